' Runs the data-layer SalesOrderLine_Overnight with 300 as a parameterless job. It logs the
' command name and maps the returned ProcResult to JobCriticalErrorResult on failure or
' JobCompletionResult on success.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes SalesOrderLine_Overnight stored procedure
''' </summary>
Public Class SalesOrderLine_Overnight
    Inherits BaseJob

    ''' <summary>
    ''' The JobExecution goes straight to BaseJob; the class holds no fields of its own.
    ''' </summary>
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessSalesOrderLine_Overnight", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Overnight.Execute(300)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' Success may carry information text, which is logged with a True first flag before
        ' completing.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
