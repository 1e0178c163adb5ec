' Runs the data-layer RefreshIndexes with 7200 as a parameterless job, logging the
' usp_Admin_ProcessRefreshIndexes name before the call. It returns a critical-error result on
' failure, or a completion result after logging any information.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes RefreshIndexes stored procedure
''' </summary>
Public Class RefreshIndexes
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_Admin_ProcessRefreshIndexes", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.RefreshIndexes.Execute(7200)

        ' An unsuccessful ProcResult stops the job here, and the information check below is
        ' skipped.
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
