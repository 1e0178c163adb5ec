' Runs one data-layer process and maps its result to the job's outcome. The process name is logged
' before the call, and any returned information is relayed after a successful call.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
  Public Class AssetEvent_Refresh : Inherits BaseJob
    Public Sub New(ByVal jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

      Dim procResult As ProcResult
      Dim gracePeriod As Integer?

      AddInfo("EXEC usp_ProcessAssetEvent_Refresh")

      ' 3600 is the largest of the fixed values these process jobs pass. It goes straight to the
      ' process without further checks.
      gracePeriod = 3600
      procResult = DataLayer.AssetEvent_Refresh.Execute(gracePeriod)
      If Not procResult.Success Then Return JobCriticalErrorResult(procResult)
      If procResult.HasInformation Then AddInfo(procResult.InformationString, True)

      Return JobCompletionResult

    End Function
  End Class
End Namespace
