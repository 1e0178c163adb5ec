' Runs the data-layer ClientInvoiceLine_Refresh with 3200 as a job that takes no parameters. It
' logs the command text first, then returns a critical-error result on failure or a completion
' result otherwise.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ClientInvoiceLine_Refresh stored procedure
''' </summary>
Public Class ClientInvoiceLine_Refresh
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessClientInvoiceLine_Refresh", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Refresh.Execute(3200)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' Only successful results reach this point; their information text, when present, is added
        ' to the job log.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
