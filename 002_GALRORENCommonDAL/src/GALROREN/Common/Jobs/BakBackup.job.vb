' Job that hands a BAK backup to JobHelper and turns the outcome into a job result. A critical
' helper failure aborts the job; anything else completes.
Imports GALROREN.Common.DAL
#Region "BAK Backup"

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
Public Class BakBackup
    Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub
    Public Overrides Function Execute() As JobExecutionResult
        ' AddInfo is passed as the callback, so the helper's progress lines are added to the job's
        ' information text. When an event log ID is set, each line is also saved to the event log.
        Dim result = New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, _fromAppDBCredentials, _toAppDBCredentials).BAKBackup(AddressOf AddInfo)
        If (result.IsCriticalError) Then Return JobCriticalErrorResult(result.CriticalErrorMessage)
        Return JobCompletionResult
    End Function
End Class
End Namespace
#End Region
