' Runs the data-layer SalesOrderLine_AssetServiceItemCalcTotals as a job with IsOvernight and
' SalesOrderLineID. Manual runs read both from the job parameters. Scheduled runs read neither,
' leaving SalesOrderLineID as Nothing and forcing IsOvernight to True. Both values are logged and
' then passed positionally, IsOvernight first, together with 5400, and the ProcResult decides
' between critical error and completion.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes SalesOrderLine_AssetServiceItemCalcTotals stored procedure
''' </summary>
Public Class SalesOrderLine_AssetServiceItemCalcTotals
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult


        '######## Stored Proc Parameters ########
        '#######################################

        Dim IsOvernight As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsOvernight = GetParameter(Of Boolean)("IsOvernight")
        End If
        Dim SalesOrderLineID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            SalesOrderLineID = GetParameter(Of Integer?)("SalesOrderLineID")
        End If

        ' Placed after the reads, so it affects scheduled runs only; manual runs keep the supplied
        ' IsOvernight.
        If _jobExecution.IsSchedule Then
            IsOvernight = True
        End If

        '#######################################
        '#######################################   
        Me.AddInfo("EXEC usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals", False, False)
        Me.AddInfo(String.Format("{0}@IsOvernight = {1}", GeneralHelpers.Space(3), IsOvernight), False, False)
        ' No SalesOrderLineID logs as NULL; an ID of 15 logs as @SalesOrderLineID = 15.
        Me.AddInfo(String.Format("{0}@SalesOrderLineID = {1}", GeneralHelpers.Space(3), If(SalesOrderLineID?.ToString(), "NULL")), False, False)

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItemCalcTotals.Execute(IsOvernight, SalesOrderLineID, 5400)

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
