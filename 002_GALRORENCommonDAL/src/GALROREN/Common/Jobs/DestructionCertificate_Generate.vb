' Runs the data-layer DestructionCertificate_Generate with 30 as a parameterless job. It reports
' the outcome through the BaseJob result members: JobCriticalErrorResult on failure,
' JobCompletionResult on success.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes DestructionCertificate_Generate stored procedure
''' </summary>
Public Class DestructionCertificate_Generate
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        ' Logged before the call, so a run that fails still shows which command was attempted.
        Me.AddInfo("EXEC usp_ProcessDestructionCertificate_Generate", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_Generate.Execute(30)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' Information text is logged only on the success path.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
