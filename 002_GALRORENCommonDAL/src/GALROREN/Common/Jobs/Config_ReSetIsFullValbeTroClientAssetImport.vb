' Runs the data-layer Config_ReSetIsFullValbeTroClientAssetImport with 30 as a job with no
' parameters. The logged command name carries a usp_System_Process prefix. The returned ProcResult
' yields a critical-error result on failure, or a completion result on success, with any
' information text logged.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes Config_ReSetIsFullValbeTroClientAssetImport stored procedure
''' </summary>
Public Class Config_ReSetIsFullValbeTroClientAssetImport
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_System_ProcessConfig_ReSetIsFullValbeTroClientAssetImport", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.Config_ReSetIsFullValbeTroClientAssetImport.Execute(30)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' HasInformation is only checked after success, so this method ignores it on the failure
        ' path.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
