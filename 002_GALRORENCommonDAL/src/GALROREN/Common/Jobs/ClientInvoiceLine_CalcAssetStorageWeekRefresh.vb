' Runs the weekly asset storage invoice-line recalculation through the data layer as a job step:
' it logs the call, ends the job critically on an unsuccessful result, and otherwise completes.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs
Public Class ClientInvoiceLine_CalcAssetStorageWeekRefresh
	Inherits BaseJob

    Public Sub New(jobExecution As Models.JobExecution)

        MyBase.New(jobExecution)

    End Sub

	Public Overrides Function Execute() As Jobs.Models.JobExecutionResult

		AddInfo("EXEC usp_ProcessClientInvoiceLine_CalcAssetStorageWeekRefresh", False)

		Dim result = APSV.DataLayer.ClientInvoiceLine_CalcAssetStorageWeekRefresh.Execute()

		If Not result.Success Then
			Return JobCriticalErrorResult(result)
		End If

		' Information is logged only when the result carries some, so a quiet run adds no extra
		' entry.
		If result.HasInformation Then
			AddInfo(result.InformationString, True)
		End If

		Return JobCompletionResult

	End Function

    End Class
End Namespace
