Namespace Config_ConveyorMode.Details

''' <summary>
''' The settings row the screen shows. Written after SalesOrderLine_WorkReq.Editor's spawn
''' parameters.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ConfigID As Integer? = Nothing

    ''' <summary>
    ''' The menu passes nothing: the screen then shows the program's own settings row.
    ''' </summary>
    Public Sub New()
        Dim settings = GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.Get(Nothing, Nothing)
        If settings.Success AndAlso settings.IsSingleRow Then _ConfigID = settings.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Config_ConveyorMode.Fields.CONFIGID)
    End Sub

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
