Imports RalnoRo.WinForms.Interfaces

Namespace RemoteServer.Editor

''' <summary>
''' Values passed in when the editor opens. DataBinder reads RemoteServerID on the first load only.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    Private _RemoteServerID As Integer? = Nothing
    Public Property RemoteServerID As Integer?
        Get
            Return _RemoteServerID
        End Get
        Set(value As Integer?)
            _RemoteServerID = value
            ' The flag is only ever set here, so setting Nothing afterwards does not clear it.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
