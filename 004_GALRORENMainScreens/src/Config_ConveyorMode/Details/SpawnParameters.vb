Namespace Config_ConveyorMode.Details

''' <summary>
''' The menu opens the settings with nothing to pass; a caller may name the settings row. Written
''' after SalesOrderLine_WorkReq.Editor's spawn parameters.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ConfigID As Integer? = Nothing
    Public Property ConfigID As Integer?
        Get
            Return _ConfigID
        End Get
        Set(value As Integer?)
            _ConfigID = value
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class

End Namespace
