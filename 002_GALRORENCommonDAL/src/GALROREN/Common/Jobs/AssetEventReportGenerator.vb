' Runs the asset event report as a job in three ordered steps. First it stamps the report's
' to-date in config. Next it exports the asset events to a CSV file through CSVReportHelper and
' uploads that file over SFTP. Last it stamps the from-date. A critical export or upload failure
' calls SendErrorEmail, which reads the recipient and extra body text from the single config row,
' and the job then ends before the from-date step. An export that yields no file only logs a
' warning and still reaches the from-date step.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs

  Public Class AssetEventReportGenerator
    Inherits BaseJob

#Region " Constructor "

    Public Sub New(ByVal jobExecution As Models.JobExecution)
      MyBase.New(jobExecution)
    End Sub

#End Region

#Region " BaseJob implementation "

    Public Overrides Function Execute() As Models.JobExecutionResult

      ' ------------------------------------------------------------------------------------------------------------------------
      ' 1. Set the Config Asset Event Rpt ToDate ...
      ' ------------------------------------------------------------------------------------------------------------------------

      AddInfo($"Setting Asset Events to DateTime in Config ...", True)
      ' The to-date is stamped first; if that fails, the job ends before any export, upload or
      ' email happens.
      Dim execResult As DAL.Framework.ProcResult = APSV.DataLayer.Config_AssetEventToDateTime.Execute
      If Not execResult.Success Then
        Return JobCriticalErrorResult(execResult)
      End If

      ' ------------------------------------------------------------------------------------------------------------------------
      ' 2. Create Asset Events Report File ...
      ' ------------------------------------------------------------------------------------------------------------------------

      AddInfo($"Creating Asset Events Report File record ...", True)
      Dim result As Structures.JobHelperResult = CSVReportHelper.ExportAssetEvent(False)

      ' There are three outcomes. No critical error and no path in Information means there was
      ' nothing to export, so only a warning is logged and the job goes on to step 3. A critical
      ' error sends the error email and ends the job. Otherwise Information holds the full path of
      ' the CSV to upload.
      If result.IsCriticalError = False AndAlso result.Information Is Nothing Then
        ' Soft failure ...
        AddWarning($"No Asset Event data to report")
      ElseIf result.IsCriticalError Then
        ' Hard failure ...
        AddInfo($"Sending Asset Events Error email ...", True)
        ' If the error email itself fails, its error is returned in place of the export error, so
        ' the export message is not reported in that case.
        Dim resultError As Structures.JobHelperResult = SendErrorEmail()
        If resultError.IsCriticalError Then
          Return JobCriticalErrorResult(resultError)
        Else
          Return JobCriticalErrorResult(result.CriticalErrorMessage)
        End If
      Else
        Dim resultFTP As SFTPHelper.Models.SFTPHelperResult

        ' The file goes to the InvoiceReportsSFTP server under its bare file name, e.g. an
        ' Information of C:\Temp\events.csv is uploaded as events.csv; the connection is closed
        ' before the upload result is checked.
        Dim sftpHelper As New SFTPHelper.SFTPHelper(DAL.Constants.Enums.RemoteServer.InvoiceReportsSFTP)
        resultFTP = sftpHelper.UploadFile(result.Information, IO.Path.GetFileName(result.Information))
        sftpHelper.Disconnect()

        If resultFTP.IsCriticalError Then
          AddInfo($"Sending Asset Events Error email ...", True)
          Dim resultError As Structures.JobHelperResult = SendErrorEmail()
          If resultError.IsCriticalError Then
            Return JobCriticalErrorResult(resultError)
          Else
            ' The SFTP result is converted to a JobHelperResult before being reported as the
            ' critical error, but only after the error email was sent successfully.
            Return JobCriticalErrorResult(CType(resultFTP, Structures.JobHelperResult))
          End If
        End If

      End If

      ' ------------------------------------------------------------------------------------------------------------------------
      ' 3. Set the Config Asset Event Rpt FromDate ...
      ' ------------------------------------------------------------------------------------------------------------------------
      AddInfo($"Setting Asset Events From DateTime in Config ...", True)
      ' Reached only when the export found no data or the upload succeeded, so a failed run
      ' returns earlier and leaves the from-date config as it was.
      execResult = APSV.DataLayer.Config_AssetEventFromDateTime.Execute
      If Not execResult.Success Then
        Return JobCriticalErrorResult(execResult)
      End If

      ' All done !
      Return JobCompletionResult

    End Function


    ''' <summary>
    ''' Builds and sends the failure notice to the address held in the config row. It returns the
    ''' config's error message when config can't be read or isn't a single row, an error result when
    ''' no address is set, and otherwise the result of sending.
    ''' </summary>
    Private Function SendErrorEmail() As Structures.JobHelperResult
      ' e-mail error ...

      ' Get Config for Error Email address
      Dim config As DAL.Framework.CacheItem = APSV.DataLayer.Config.Get
      If Not config.Success Then
        Return New Structures.JobHelperResult(config.ExtendedErrorMessage)
      Else
        If Not config.IsSingleRow Then
          Return New Structures.JobHelperResult(config.SingleRowDataErrorMessage)
        End If

        ' A null address stops here with an error result rather than trying to send an email with
        ' no recipient.
        If config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ASSETEVENTREPORTERROREMAILADDRESS) Is Nothing Then
          Return New Structures.JobHelperResult($"{"An error occurred while"} Sending the Asset Events Report Error Email {vbCrLf}{vbCrLf}No Asset Events Report Error Email address set")
        End If

        ' Send resulting Error Email ...
        Dim email As New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail) With {
        .Subject = $"Asset Events Report Generation failed - {APSV.SysDate:dd MMMM yyyy}",
        .Body = $"Asset Events Report Generation failed overnight.{vbCrLf}{config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.REPORTERROREMAILTEXT)}"
      }

        ' The subject carries APSV.SysDate as day, full month name and year, and the body appends
        ' the configured report error text on a new line; the address checked above is the only
        ' recipient.
        email.AddRecipient(config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ASSETEVENTREPORTERROREMAILADDRESS))

        Return email.Send
      End If
    End Function

#End Region

  End Class

End Namespace
