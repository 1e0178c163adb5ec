' Runs the data-layer ClientAssetImport_ValbeTro_Delete with the argument 30 as a job and takes no
' job parameters. It reports success or a critical error from the ProcResult it gets back.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ClientAssetImport_ValbeTro_Delete stored procedure
''' </summary>
Public Class ClientAssetImport_ValbeTro_Delete
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessClientAssetImport_ValbeTro_Delete", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetImport_ValbeTro_Delete.Execute(30)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' Reached only on success; the information text is logged with a True first flag, unlike
        ' the False used for the command line above.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
