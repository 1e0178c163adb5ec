' Runs the data-layer ClientInvoice_CalcTotals as a job. Manual runs take ClientInvoiceID,
' IsUpdated, IsOvernight and WebUID from the job parameters. Scheduled runs read none, leaving the
' IDs as Nothing and IsUpdated False, and set IsOvernight to True. All four are logged, then
' passed with an extra Nothing and the value 1800, and the ProcResult decides between critical
' error and completion.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ClientInvoice_CalcTotals stored procedure
''' </summary>
Public Class ClientInvoice_CalcTotals
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult


        '######## Stored Proc Parameters ########
        '#######################################

        Dim ClientInvoiceID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            ClientInvoiceID = GetParameter(Of Integer?)("ClientInvoiceID")
        End If
        Dim IsUpdated As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsUpdated = GetParameter(Of Boolean)("IsUpdated")
        End If
        Dim IsOvernight As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsOvernight = GetParameter(Of Boolean)("IsOvernight")
        End If
        Dim WebUID As Integer? = Nothing
        If Not _jobExecution.IsSchedule Then
            WebUID = GetParameter(Of Integer?)("WebUID")
        End If

        ' Runs after the reads, so it wins only for scheduled runs; a manual run keeps whatever
        ' IsOvernight parameter was supplied.
        If _jobExecution.IsSchedule Then
            IsOvernight = True
        End If

        '#######################################
        '#######################################   
        Me.AddInfo("EXEC usp_ProcessClientInvoice_CalcTotals", False, False)
        Me.AddInfo(String.Format("{0}@ClientInvoiceID = {1}", GeneralHelpers.Space(3), If(ClientInvoiceID?.ToString(), "NULL")), False, False)
        Me.AddInfo(String.Format("{0}@IsUpdated = {1}", GeneralHelpers.Space(3), IsUpdated), False, False)
        Me.AddInfo(String.Format("{0}@IsOvernight = {1}", GeneralHelpers.Space(3), IsOvernight), False, False)
        ' An absent WebUID logs as NULL, and a WebUID of 7 logs as @WebUID = 7.
        Me.AddInfo(String.Format("{0}@WebUID = {1}", GeneralHelpers.Space(3), If(WebUID?.ToString(), "NULL")), False, False)

        ' The fifth argument is always Nothing from this job and is not among the logged
        ' parameters; arguments are positional and must follow the data-layer order.
        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_CalcTotals.Execute(ClientInvoiceID, IsUpdated, IsOvernight, WebUID, Nothing, 1800)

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
