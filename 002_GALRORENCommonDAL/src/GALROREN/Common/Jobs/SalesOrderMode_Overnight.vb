' Logs the procedure name, then runs the overnight sales order mode procedure with the argument
' 30. A failed response aborts the job; otherwise any returned information is added to the job's
' text before it completes.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
Public Class SalesOrderMode_Overnight
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        AddInfo("EXEC usp_ProcessSalesOrderMode_Overnight")

        Dim response = DataLayer.SalesOrderMode_Overnight.Execute(30)

        If Not (response.Success) Then
            Return JobCriticalErrorResult(response)
        End If

        If (response.HasInformation) Then AddInfo(response.InformationString)

        Return JobCompletionResult

    End Function

End Class
End Namespace
