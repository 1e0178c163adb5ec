' Builds the in-stock asset CSV report through CSVReportHelper and uploads the resulting file over
' SFTP. If the report build or the upload fails, Execute first calls SendErrorEmail to alert the
' address stored in Config and then returns a critical result. A report with no data only produces
' a warning, and the job still completes.
Imports GALROREN.Common.DAL
Imports System.IO
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.Structures

Namespace Global.GALROREN.Common.Jobs
  Public Class InStockAssetReportGenerator
    Inherits BaseJob

#Region " Constructor "

    Public Sub New(ByVal jobExecution As Models.JobExecution)
      MyBase.New(jobExecution)
    End Sub

#End Region

#Region " BaseJob "

    Public Overrides Function Execute() As JobExecutionResult
      Me.AddInfo("Creating In Stock Asset Report File record ...", True, False)

      Dim reportResult As JobHelperResult

      reportResult = CSVReportHelper.ExportInStockAsset_List()

      ' Information carries the path of the generated file. When it is Nothing and there is no
      ' error, there was nothing to report, so there is nothing to upload.
      If Not reportResult.IsCriticalError AndAlso (reportResult.Information Is Nothing) Then
        Me.AddWarning("No In Stock Asset data to report", False)
      Else
        If reportResult.IsCriticalError Then
          Me.AddInfo("Sending In Stock Asset Error email ...", True, False)
          ' The alert is sent before returning. If the alert itself fails, its error is returned
          ' instead of the report error.
          Dim errorEmailJobHelperResult As JobHelperResult = SendErrorEmail()
          If errorEmailJobHelperResult.IsCriticalError Then
            Return Me.JobCriticalErrorResult(errorEmailJobHelperResult)
          End If

          Return Me.JobCriticalErrorResult(reportResult.CriticalErrorMessage)
        End If

        Dim sftpClient As New SFTPHelper.SFTPHelper(DAL.Constants.Enums.RemoteServer.InvoiceReportsSFTP, False)
        ' The local file's name without its directory is used as the remote file name.
        Dim uploadResult As SFTPHelper.Models.SFTPHelperResult = sftpClient.UploadFile(reportResult.Information, Path.GetFileName(reportResult.Information), True)

        ' The connection is closed before the upload result is checked, so it is closed whether or
        ' not the upload succeeded.
        sftpClient.Disconnect()

        If uploadResult.IsCriticalError Then
          Me.AddInfo("Sending In Stock Asset Error email ...", True, False)
          Dim errorEmailJobHelperResult As JobHelperResult = SendErrorEmail()
          If errorEmailJobHelperResult.IsCriticalError Then
            Return Me.JobCriticalErrorResult(errorEmailJobHelperResult)
          End If

          Return Me.JobCriticalErrorResult(uploadResult)
        End If
      End If

      Return Me.JobCompletionResult
    End Function

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Requires exactly one Config row and a non-Nothing error address. Otherwise it returns a
    ''' critical result without sending.
    ''' </summary>
    Private Function SendErrorEmail() As JobHelperResult
      Dim configCache As CacheItem = DataLayer.Config.Get()
      If Not configCache.Success Then
        Return New JobHelperResult(configCache.ExtendedErrorMessage)
      End If

      If Not configCache.IsSingleRow Then
        Return New JobHelperResult(configCache.SingleRowDataErrorMessage)
      End If

      If configCache.Data.Rows(0).Field(Of String)(Silos.Config.Fields.INSTOCKASSETREPORTERROREMAILADDRESS) Is Nothing Then
        Return New JobHelperResult(String.Format("{0} Sending the In Stock Asset Report Error Email {1}{2} No In Stock Asset Report Error Email address set", "An error occurred while", vbNewLine, vbNewLine))
      End If

      ' Uses the main mail server rather than the foreign-asset one. The body is a fixed failure
      ' line followed by the report-error text from Config.
      Dim email As New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail) With {.Subject = String.Format("In Stock Asset Report Generation failed - {0:dd MMMM yyyy}", SysDate), .Body = String.Format("In Stock Asset Report Generation failed overnight{0}{1}", vbNewLine, configCache.Data.Rows(0).Field(Of String)(Silos.Config.Fields.REPORTERROREMAILTEXT))}
      email.AddRecipient(configCache.Data.Rows(0).Field(Of String)(Silos.Config.Fields.INSTOCKASSETREPORTERROREMAILADDRESS))

      Return email.Send()
    End Function

#End Region

  End Class
End Namespace
