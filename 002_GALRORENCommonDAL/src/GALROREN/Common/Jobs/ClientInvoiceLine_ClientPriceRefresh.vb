' Runs the data-layer ClientInvoiceLine_ClientPriceRefresh as a job with three values. A manual
' run reads ClientInvoiceID, IsPriceRefreshReq and IsOvernight from its job parameters; a
' scheduled run reads none and forces IsOvernight to True. The values are logged under their
' procedure parameter names, then passed positionally in that same order.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ClientInvoiceLine_ClientPriceRefresh stored procedure
''' </summary>
Public Class ClientInvoiceLine_ClientPriceRefresh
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
        Dim IsPriceRefreshReq As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsPriceRefreshReq = GetParameter(Of Boolean)("IsPriceRefreshReq")
        End If
        Dim IsOvernight As Boolean = Nothing
        If Not _jobExecution.IsSchedule Then
            IsOvernight = GetParameter(Of Boolean)("IsOvernight")
        End If

        ' Applied after the reads, so a scheduled run sends ClientInvoiceID as Nothing,
        ' IsPriceRefreshReq as False (Nothing assigned to a Boolean is False) and IsOvernight as
        ' True.
        If _jobExecution.IsSchedule Then
            IsOvernight = True
        End If

        '#######################################
        '#######################################   
        Me.AddInfo("EXEC usp_ProcessClientInvoiceLine_ClientPriceRefresh", False, False)
        ' ToString through ?. yields Nothing when no ID is set, so If falls back to NULL; an ID of
        ' 42 logs as @ClientInvoiceID = 42.
        Me.AddInfo(String.Format("{0}@ClientInvoiceID = {1}", GeneralHelpers.Space(3), If(ClientInvoiceID?.ToString(), "NULL")), False, False)
        Me.AddInfo(String.Format("{0}@IsPriceRefreshReq = {1}", GeneralHelpers.Space(3), IsPriceRefreshReq), False, False)
        Me.AddInfo(String.Format("{0}@IsOvernight = {1}", GeneralHelpers.Space(3), IsOvernight), False, False)

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ClientPriceRefresh.Execute(ClientInvoiceID, IsPriceRefreshReq, IsOvernight, 1800)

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
