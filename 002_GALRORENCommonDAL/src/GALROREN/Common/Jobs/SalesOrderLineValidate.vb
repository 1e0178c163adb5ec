' Reports invalid sales order lines: it logs a warning with the count and lists each line's serial
' number and status. It can also email the lines marked user-visible to an address held in the
' config. The validation list and the config are both fetched before either is checked. Nothing is
' written back to the lines.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Jobs
  Public Class SalesOrderLineValidate : Inherits BaseJob
    Public Sub New(ByVal jobExecution As JobExecution)
      MyBase.New(jobExecution)
    End Sub

    Public Overrides Function Execute() As JobExecutionResult

      Dim record As DataRow
      Dim listCacheItem As CacheItem
      Dim configCacheItem As CacheItem
      Dim jobHelperResult As JobHelperResult
      Dim stringBuilder As System.Text.StringBuilder

      ' Both fetches run first, and the config is checked before the list. If both fail, the error
      ' reported is the config's.
      listCacheItem = DataLayer.SalesOrderLine_Validate.Get
      configCacheItem = DataLayer.Config.Get
      If Not configCacheItem.Success Then Return JobCriticalErrorResult(configCacheItem)
      ' A config result that is not a single row also ends the job, because row 0 is read later
      ' for the email address.
      If Not configCacheItem.IsSingleRow Then Return JobCriticalErrorResult(configCacheItem)
      If Not listCacheItem.Success Then Return JobCriticalErrorResult(listCacheItem)


      stringBuilder = New System.Text.StringBuilder

      If GeneralHelpers.IsNotEmpty(listCacheItem.Data) Then
        For Each record In listCacheItem.Data.Rows
          ' Each line is written as "* serial - status". For example, two invalid rows produce two
          ' such lines under a warning of "2 Invalid Sales Order Line(s)".
          stringBuilder.AppendLine($"* {record.Field(Of String)(SalesOrderLine_Validate.Fields.ASSETSERIALNO)} - {record.Field(Of String)(SalesOrderLine_Validate.Fields.RECORDSTATUS)}")
        Next
        AddWarning($"{listCacheItem.Data.Rows.Count} Invalid Sales Order Line(s)")
        AddInfo(stringBuilder.ToString, True)


        ' An email is sent only when at least one row has ISUSERVISIBLE True and the config email
        ' address is not Nothing. Otherwise only the log entries above are written.
        If GeneralHelpers.IsNotEmpty(GeneralHelpers.Filter(listCacheItem.Data, SalesOrderLine_Validate.Fields.ISUSERVISIBLE, True)) Then
          If Not configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.INVALIDSALESORDERLINEEMAILADDRESS) Is Nothing Then
            AddInfo($"Emailing list of Invalid SalesOrderLine(s) to {configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.INVALIDSALESORDERLINEEMAILADDRESS)}", True)
            ' The builder is cleared and refilled with only the visible rows, so the email can
            ' list fewer lines than the log.
            stringBuilder.Clear()
            For Each record In GeneralHelpers.Filter(listCacheItem.Data, SalesOrderLine_Validate.Fields.ISUSERVISIBLE, True).Rows
              stringBuilder.AppendLine($"* {record.Field(Of String)(SalesOrderLine_Validate.Fields.ASSETSERIALNO)} - {record.Field(Of String)(SalesOrderLine_Validate.Fields.RECORDSTATUS)}")
            Next
            ' This helper is built without a remote server argument, unlike the repatriation
            ' emailers. The subject and body name the application, the instance and the system
            ' date.
            Dim emailHelper As New EmailHelper
            emailHelper.Subject = $"{APSV.AppDisplayName} - {APSV.AppInstance} Invalid Consignment Order Line(s) - {APSV.SysDate:dd MMMM yyyy}"
            emailHelper.Body = $"The following Consignment Order Lines are outstanding as of {APSV.SysDate:dd MMMM yyyy} in the {APSV.AppInstance} Instance of {APSV.AppDisplayName}" + vbCrLf + vbCrLf + stringBuilder.ToString
            emailHelper.AddRecipient(configCacheItem.Data.Rows(0).Field(Of String)(Config.Fields.INVALIDSALESORDERLINEEMAILADDRESS))
            jobHelperResult = emailHelper.Send()
            ' A send failure turns the job into a critical error, even though the warning and the
            ' list have already been logged.
            If jobHelperResult.IsCriticalError Then Return JobCriticalErrorResult(jobHelperResult)
          End If
        End If
      Else
        AddInfo("No Invalid Sales Order Lines", True)
      End If

      Return JobCompletionResult

    End Function
  End Class

End Namespace
