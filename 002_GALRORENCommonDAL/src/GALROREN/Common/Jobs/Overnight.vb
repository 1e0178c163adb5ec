' Runs the data-layer Overnight with 30 as a job with no parameters. It logs
' usp_System_ProcessOvernight first and converts the ProcResult into a critical-error result or a
' completion result.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes Overnight stored procedure
''' </summary>
Public Class Overnight
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    ''' <summary>
    ''' The data-layer call inside needs its full namespace, because the bare name Overnight in this
    ''' namespace is this job class.
    ''' </summary>
    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_System_ProcessOvernight", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.Overnight.Execute(30)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
