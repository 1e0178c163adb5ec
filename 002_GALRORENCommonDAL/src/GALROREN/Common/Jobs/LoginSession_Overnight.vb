' Runs the data-layer LoginSession_Overnight with 1800 as a parameterless job. The
' usp_System_Process command name is logged and the call is made. The ProcResult then ends the job
' as a critical error or, once any information is logged, as completed.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes LoginSession_Overnight stored procedure
''' </summary>
Public Class LoginSession_Overnight
    Inherits BaseJob

    ''' <summary>
    ''' The JobExecution is handed straight to BaseJob; this class keeps no state of its own.
    ''' </summary>
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_System_ProcessLoginSession_Overnight", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.LoginSession_Overnight.Execute(1800)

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
