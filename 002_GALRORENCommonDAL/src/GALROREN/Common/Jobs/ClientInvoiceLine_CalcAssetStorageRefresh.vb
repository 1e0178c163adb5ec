' Runs the data-layer ClientInvoiceLine_CalcAssetStorageRefresh with 7200 as a parameterless job.
' The command name is logged first and the returned ProcResult is checked for success. On success,
' any information text is added to the log before the completion result is returned.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ClientInvoiceLine_CalcAssetStorageRefresh stored procedure
''' </summary>
Public Class ClientInvoiceLine_CalcAssetStorageRefresh
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CalcAssetStorageRefresh.Execute(7200)

        ' On failure the ProcResult itself is handed to JobCriticalErrorResult, with Nothing as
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
