' Builds the invoiceable activity CSV export for the current system date and uploads the file to
' the invoice reports SFTP server. Execute has three outcomes. When there is no file path and no
' error, it only warns. When the export or the upload fails, it sends an error email and ends the
' job critically. Otherwise the job completes. SendErrorEmail reads the single config row for the
' recipient and the extra body text, and a failure to send it replaces the original error in what
' the job returns.
Imports GALROREN.Common.DAL
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs
	Public Class InvoiceableActivityReportGenerator
		Inherits BaseJob

		Public Sub New(jobExecution As Models.JobExecution)
			MyBase.New(jobExecution)
		End Sub

		Public Overrides Function Execute() As Jobs.Models.JobExecutionResult

			AddInfo("Creating Invoiceable Activity Report File record ...", True)

			Dim result = Helpers.CSVReportHelper.ExportClientInvoiceLine_ReportList(APSV.SysDate)

			' A non-error result with no Information means nothing was exported; the job still
			' completes, with only a warning.
			If Not result.IsCriticalError AndAlso result.Information Is Nothing Then
				AddWarning("No Invoiceable Activity data to report")
			Else

				If result.IsCriticalError Then

					AddInfo("Sending Invoiceable Activity Error email ...", True)

					' If the email fails, that failure is what the job reports, so the export
					' error message is lost in that case.
					Dim sendMailResult = SendErrorEmail()
					If sendMailResult.IsCriticalError Then
						Return JobCriticalErrorResult(sendMailResult)
					End If

					Return JobCriticalErrorResult(result.CriticalErrorMessage)

				Else
					Dim sFTPHelper As New Helpers.SFTPHelper.SFTPHelper(DAL.Constants.Enums.RemoteServer.InvoiceReportsSFTP)

					' Information holds the local file path; the remote name is only its file-name
					' part.
					Dim copyToSFTPResult As Helpers.SFTPHelper.Models.SFTPHelperResult = sFTPHelper.UploadFile(result.Information, IO.Path.GetFileName(result.Information))

					If copyToSFTPResult.IsCriticalError Then

						AddInfo("Sending Invoiceable Activity Error email ...", True)

						Dim sendMailResult = SendErrorEmail()
						If sendMailResult.IsCriticalError Then
							Return JobCriticalErrorResult(sendMailResult)
						End If

						Return JobCriticalErrorResult(copyToSFTPResult)

					End If
				End If
			End If

			Return JobCompletionResult
		End Function

		Private Function SendErrorEmail() As Structures.JobHelperResult

			Dim result As Structures.JobHelperResult
			Dim configCacheItem As DAL.Framework.CacheItem

			' Config must come back successfully as exactly one row; otherwise an error result is
			' returned without sending anything.
			configCacheItem = APSV.DataLayer.Config.Get(Nothing)

			If Not configCacheItem.Success Then
				result = New Structures.JobHelperResult(configCacheItem.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
				Return result
			End If

			If Not configCacheItem.IsSingleRow Then
				result = New Structures.JobHelperResult(configCacheItem.SingleRowDataErrorMessage, Nothing, False, Nothing, Nothing)
				Return result
			End If

			' A missing recipient address stops the email and yields an error result.
			If configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.INVOICEABLEACTIVITYREPORTERROREMAILADDRESS) Is Nothing Then
				result = New Structures.JobHelperResult($"{"An error occurred while"} Sending the Invoiceable Activity Report Error Email {vbCrLf}{vbCrLf}No Invoiceable Activity Report Error Email address set", Nothing, False, Nothing, Nothing)
				Return result
			End If

			Dim o365MailHelper As New Helpers.EmailHelper(1, Nothing)
			o365MailHelper.Subject = $"Invoiceable Activity Report Generation failed - {APSV.SysDate:dd MMMM yyyy}"
			o365MailHelper.Body = $"Invoiceable Activity Report Generation failed overnight.{vbCrLf}{configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTERROREMAILTEXT)}"
			o365MailHelper.AddRecipient(configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.INVOICEABLEACTIVITYREPORTERROREMAILADDRESS), Nothing)

			' Send the generated email, no FileRef_ID
			result = o365MailHelper.Send(True, Nothing, 2)
			Return result
		End Function

	End Class
End Namespace
