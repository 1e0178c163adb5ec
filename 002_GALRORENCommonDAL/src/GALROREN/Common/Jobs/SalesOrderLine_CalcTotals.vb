' Runs the data-layer SalesOrderLine_CalcTotals as a job with six values. Manual runs read
' SalesOrderLineID, IsOvernight, DispatchOrderID, AssetID, IsUpdated and SalesOrderID from the job
' parameters. Scheduled runs read none, so the four IDs stay Nothing, IsUpdated is False and
' IsOvernight is set to True. Each value is logged under its procedure name, then all six are
' passed in the same order with 9000, and the ProcResult decides between critical error and
' completion.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes SalesOrderLine_CalcTotals stored procedure
''' </summary>
Public Class SalesOrderLine_CalcTotals
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult


        '######## Stored Proc Parameters ########
        '#######################################

        Dim SalesOrderLineID As Integer? = Nothing
        ' Each read sits behind its own IsSchedule test; a new parameter needs the same guard to
        ' keep scheduled runs parameter-free.
        If Not _jobExecution.IsSchedule Then
            SalesOrderLineID = GetParameter(Of Integer?)("SalesOrderLineID")
        End If
        Dim IsOvernight As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsOvernight = GetParameter(Of Boolean)("IsOvernight")
        End If
        Dim DispatchOrderID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            DispatchOrderID = GetParameter(Of Integer?)("DispatchOrderID")
        End If
        Dim AssetID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            AssetID = GetParameter(Of Integer?)("AssetID")
        End If
        Dim IsUpdated As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsUpdated = GetParameter(Of Boolean)("IsUpdated")
        End If
        Dim SalesOrderID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            SalesOrderID = GetParameter(Of Integer?)("SalesOrderID")
        End If

        ' Runs after all reads, so a manual run keeps its own IsOvernight and only scheduled runs
        ' get True.
        If _jobExecution.IsSchedule Then
            IsOvernight = True
        End If

        '#######################################
        '#######################################   
        Me.AddInfo("EXEC usp_ProcessSalesOrderLine_CalcTotals", False, False)
        Me.AddInfo(String.Format("{0}@SalesOrderLineID = {1}", GeneralHelpers.Space(3), If(SalesOrderLineID?.ToString(), "NULL")), False, False)
        Me.AddInfo(String.Format("{0}@IsOvernight = {1}", GeneralHelpers.Space(3), IsOvernight), False, False)
        ' Each nullable ID falls back to NULL in the log; for example DispatchOrderID 9 with no
        ' AssetID logs @DispatchOrderID = 9 and then @AssetID = NULL.
        Me.AddInfo(String.Format("{0}@DispatchOrderID = {1}", GeneralHelpers.Space(3), If(DispatchOrderID?.ToString(), "NULL")), False, False)
        Me.AddInfo(String.Format("{0}@AssetID = {1}", GeneralHelpers.Space(3), If(AssetID?.ToString(), "NULL")), False, False)
        Me.AddInfo(String.Format("{0}@IsUpdated = {1}", GeneralHelpers.Space(3), IsUpdated), False, False)
        Me.AddInfo(String.Format("{0}@SalesOrderID = {1}", GeneralHelpers.Space(3), If(SalesOrderID?.ToString(), "NULL")), False, False)

        ' Arguments are positional, so their order must match the data-layer Execute; swapping two
        ' Integer? IDs would still compile and send the wrong values.
        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(SalesOrderLineID, IsOvernight, DispatchOrderID, AssetID, IsUpdated, SalesOrderID, 9000)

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
