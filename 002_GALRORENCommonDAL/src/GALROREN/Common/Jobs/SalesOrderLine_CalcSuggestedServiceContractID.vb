' Runs the data-layer SalesOrderLine_CalcSuggestedServiceContractID as a job with one value,
' ClientID. ClientID is read from the job parameters on manual runs and left as Nothing on
' scheduled runs. It is logged and passed with 60, and the ProcResult decides between a critical
' error and completion.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes SalesOrderLine_CalcSuggestedServiceContractID stored procedure
''' </summary>
Public Class SalesOrderLine_CalcSuggestedServiceContractID
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult


        '######## Stored Proc Parameters ########
        '#######################################

        Dim ClientID As Integer? = Nothing
        ' There is no IsOvernight flag here, so a scheduled run differs from a manual one only by
        ' sending no ClientID.
        If Not _jobExecution.IsSchedule Then
            ClientID = GetParameter(Of Integer?)("ClientID")
        End If

        '#######################################
        '#######################################   
        Me.AddInfo("EXEC usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID", False, False)
        ' Logs NULL when ClientID has no value.
        Me.AddInfo(String.Format("{0}@ClientID = {1}", GeneralHelpers.Space(3), If(ClientID?.ToString(), "NULL")), False, False)

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(ClientID, 60)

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
