' Reports invalid stock locations by logging a warning with their count and an info entry listing
' each location's name and record status. When the list is empty, it logs that no invalid stock
' locations were found. A failed fetch ends the job as a critical error. Nothing is emailed or
' written back.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs
  Public Class StockLocationValidate : Inherits BaseJob
    Public Sub New(ByVal jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

      Dim record As DataRow
      Dim cacheItem As CacheItem

      cacheItem = DataLayer.StockLocation_Validate.Get
      If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem)

      Dim stringBuilder As New System.Text.StringBuilder

      If GeneralHelpers.IsNotEmpty(cacheItem.Data) Then
        For Each record In cacheItem.Data.Rows
          ' With three invalid rows, for example, this produces three "* name - status" lines
          ' under a warning of "3 Invalid Stock Location(s)".
          stringBuilder.AppendLine($"* {record.Field(Of String)(StockLocation_Validate.Fields.STOCKLOCATIONNAME)} - {record.Field(Of String)(StockLocation_Validate.Fields.RECORDSTATUS)}")
        Next
        AddWarning($"{cacheItem.Data.Rows.Count} Invalid Stock Location(s)")
        AddInfo(stringBuilder.ToString, True)
      Else
        AddInfo("No Invalid Stock Locations", True)
      End If

      Return JobCompletionResult

    End Function
  End Class
End Namespace
