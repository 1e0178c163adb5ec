' Runs the data-layer EventLog_Overnight with 1800 as a job with no inputs. It logs the command
' name first, then returns JobCriticalErrorResult for a failed ProcResult or JobCompletionResult
' otherwise.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes EventLog_Overnight stored procedure
''' </summary>
Public Class EventLog_Overnight
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_System_ProcessEventLog_Overnight", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.EventLog_Overnight.Execute(1800)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' A successful result may carry information text; it is logged with a True first flag,
        ' while the command line above uses False.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
