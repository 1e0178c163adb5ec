Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Refreshes the database security of every user and role through SecurityHelper.ProcessAllSecurity.
''' </summary>
Public Class SecurityRefresh
    Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub
    Public Overrides Function Execute() As JobExecutionResult
        ' Passes the job's own AddInfo, AddWarning and AddError as callbacks, so the messages
        ' ProcessAllSecurity reports end up in this run's result.
        Dim result = SecurityHelper.ProcessAllSecurity(_toAppDbService, AddressOf AddInfo, AddressOf AddWarning, AddressOf AddError)
        ' A critical error ends the run through JobCriticalErrorResult with the helper's message;
        ' otherwise the completion result is returned.
        If (result.IsCriticalError) Then Return JobCriticalErrorResult(result.CriticalErrorMessage)
        Return JobCompletionResult
    End Function
End Class
End Namespace
