' Runs the data-layer SalesOrderLine_AssetReportStatusID with 300 as a job taking no parameters.
' The command name is logged and the call is made. Its ProcResult becomes a critical-error result
' or, after any information text is logged, a completion result.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes SalesOrderLine_AssetReportStatusID stored procedure
''' </summary>
Public Class SalesOrderLine_AssetReportStatusID
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessSalesOrderLine_AssetReportStatusID", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetReportStatusID.Execute(300)

        ' Failure is checked before information, so only successful runs log the information text
        ' here.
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
