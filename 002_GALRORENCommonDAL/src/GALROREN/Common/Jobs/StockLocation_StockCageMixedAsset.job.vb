' Runs the stock cage mixed asset procedure for stock locations, passing 3600 to Execute, after
' recording the statement name in the job information. Failure becomes a critical-error result;
' success adds any returned information before completing.
Imports GALROREN.Common.DAL
#Region "ResetStockCageMixedAsset"
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
Public Class StockLocation_StockCageMixedAsset
    Inherits BaseJob
    Public Sub New(jobExecution As JobExecution)
        MyBase.New(jobExecution)
    End Sub
    Public Overrides Function Execute() As JobExecutionResult
        AddInfo("EXEC usp_ProcessStockLocation_StockCageMixedAsset")
        Dim response = DataLayer.StockLocation_StockCageMixedAsset.Execute(3600)
        If (Not response.Success) Then
            Return JobCriticalErrorResult(response)
        End If
        If (response.HasInformation) Then AddInfo(response.InformationString)
        Return JobCompletionResult
    End Function
End Class
End Namespace
#End Region
