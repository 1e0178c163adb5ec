' Runs the data-layer Config_SetIsFullValbeTroClientAssetImport with 30 as a parameterless job. It
' logs its usp_System_Process command name first and maps the ProcResult to a critical error or a
' completion.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes Config_SetIsFullValbeTroClientAssetImport stored procedure
''' </summary>
Public Class Config_SetIsFullValbeTroClientAssetImport
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_System_ProcessConfig_SetIsFullValbeTroClientAssetImport", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.Config_SetIsFullValbeTroClientAssetImport.Execute(30)

        ' The data-layer call above needs its full namespace, since within this namespace the bare
        ' name would refer to this job class rather than the data-layer type.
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
