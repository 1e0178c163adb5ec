' Runs the data-layer SalesOrderLine_OperativeProcessingRefresh with 1800 as a job that takes no
' parameters. The usp_ProcessSalesOrderLine_OperativeProcessingRefresh name is logged and the call
' made. The ProcResult is then turned into a critical-error result or a completion result.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes SalesOrderLine_OperativeProcessingRefresh stored procedure
''' </summary>
Public Class SalesOrderLine_OperativeProcessingRefresh
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessSalesOrderLine_OperativeProcessingRefresh", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingRefresh.Execute(1800)

        ' A failed result ends the run immediately; the ProcResult is passed to
        ' JobCriticalErrorResult with Nothing as the second argument.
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
