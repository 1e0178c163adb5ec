' Executes the data-layer ClientAssetImport_ValbeTro_Commit with 600 under the job framework. It
' logs the command and makes the call, then either stops with a critical error on failure or logs
' any information text and completes.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ClientAssetImport_ValbeTro_Commit stored procedure
''' </summary>
Public Class ClientAssetImport_ValbeTro_Commit
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessClientAssetImport_ValbeTro_Commit", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetImport_ValbeTro_Commit.Execute(600)

        ' The call above uses the full namespace because, inside this namespace, the bare name
        ' ClientAssetImport_ValbeTro_Commit would resolve to this job class itself.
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
