Imports GALROREN.Common.Helpers

Namespace Config_ReportText.Details

''' <summary>
''' ConfigID names the settings record to show. The menu passes none, so it starts as the
''' database's one Config row. Written after EventLog.Editor's spawn parameters.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property ConfigID As Integer?

    Public Sub New()
        Dim config = APSV.DataLayer.Config.Get(Nothing)
        If config.Success AndAlso config.IsSingleRow Then ConfigID = config.GetSingleValue(Of Integer?)(Common.DAL.Silos.Config.Fields.CONFIGID, True)
    End Sub

End Class

End Namespace
