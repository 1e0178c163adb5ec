' Runs the data-layer DBUser_DeleteIsNotVerified with 30 as a job. The
' usp_Permissions_ProcessDBUser_DeleteIsNotVerified name is logged before the call. The ProcResult
' then produces a critical-error result on failure or, after any information text is logged, a
' completion result.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes DBUser_DeleteIsNotVerified stored procedure
''' </summary>
Public Class DBUser_DeleteIsNotVerified
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_Permissions_ProcessDBUser_DeleteIsNotVerified", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DeleteIsNotVerified.Execute(30)

        ' The failed ProcResult is passed on to JobCriticalErrorResult as it is, with Nothing as
        ' its second argument.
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
