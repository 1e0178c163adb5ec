' Holds two optional integer IDs handed over on a spawn call. Assigning a value to either ID
' raises HasSpawnCallValue, and nothing here lowers it again.
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceItem.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ' Here's the ID that we're expecting
    Private _ServiceContractID As Integer? = Nothing
    Public Property ServiceContractID As Integer?
        Get
            Return Me._ServiceContractID
        End Get
        Set(value As Integer?)
            Me._ServiceContractID = value
            ' Only an actual value sets the flag, and assigning Nothing leaves it untouched. So
            ' assigning 5 and then Nothing keeps HasSpawnCallValue True while the ID reads
            ' Nothing.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

    Private _ServiceItemID As Integer? = Nothing
    Public Property ServiceItemID As Integer?
        Get
            Return Me._ServiceItemID
        End Get
        Set(value As Integer?)
            Me._ServiceItemID = value
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
