' Runs the overnight sales order procedure through the data layer, logging the statement name
' first. A failed call aborts the job; otherwise any information the procedure returns is appended
' before the completion result.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
Public Class SalesOrder_Overnight
    Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo($"EXEC usp_ProcessSalesOrder_Overnight")

        Dim response = APSV.DataLayer.SalesOrder_Overnight.Execute()

        If Not (response.Success) Then
            Return JobCriticalErrorResult(response)
        End If

        If (response.HasInformation) Then AddInfo(response.InformationString)

        Return JobCompletionResult

    End Function
End Class
End Namespace
