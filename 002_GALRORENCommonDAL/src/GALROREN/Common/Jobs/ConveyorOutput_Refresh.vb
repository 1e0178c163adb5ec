' Runs the data-layer ConveyorOutput_Refresh with 900 as a job with no inputs. The command is
' logged and the call made, and the returned ProcResult becomes a critical-error result or a
' completion result.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports System.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.DAL.Framework

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Executes ConveyorOutput_Refresh stored procedure
''' </summary>
Public Class ConveyorOutput_Refresh
    Inherits BaseJob

    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

        Me.AddInfo("EXEC usp_ProcessConveyorOutput_Refresh", False, False)

        '######## Stored Proc Parameters ########
        '#######################################

        Dim statusMessage As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_Refresh.Execute(900)

        If Not statusMessage.Success Then
            Return JobCriticalErrorResult(statusMessage, Nothing)
        End If

        ' Success with information text adds that text to the log before completing; success
        ' without it completes with nothing further logged.
        If statusMessage.HasInformation Then
            Me.AddInfo(statusMessage.InformationString, True, False)
        End If

        Return JobCompletionResult

    End Function

End Class
End Namespace
