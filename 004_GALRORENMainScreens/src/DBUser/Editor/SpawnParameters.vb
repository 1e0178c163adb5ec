Imports RalnoRo.WinForms.Interfaces

Namespace DBUser.Editor

''' <summary>
''' Values passed in when the editor opens. DataBinder reads DBUserID on the first load only.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    Private _DBUserID As Integer? = Nothing
    Public Property DBUserID As Integer?
        Get
            Return _DBUserID
        End Get
        Set(value As Integer?)
            _DBUserID = value
            ' The flag is only ever set here, so setting Nothing afterwards does not clear it.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
