' Carries the optional client ID passed when this screen is spawned, and raises the flag that
' tells the screen a spawn value is present.
Imports RalnoRo.WinForms.Interfaces

Namespace ClientSIMIMEI.Details

Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value

            ' Only a value turns the flag on; setting Nothing afterwards leaves HasSpawnCallValue
            ' True.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
End Class

End Namespace
