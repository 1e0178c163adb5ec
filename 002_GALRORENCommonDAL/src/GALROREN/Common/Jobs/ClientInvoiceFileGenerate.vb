' Produces the files for client invoices whose statement is confirmed and waiting for its files.
' For each such invoice on statement version 1, it exports up to six breakdown CSVs as flagged on
' the row, uploads each one and records it as a CSV that is not an attachment. For every invoice
' it then renders the PDF, uploads it as the statement and records it as an attachment. Invoices
' flagged for email are then sent to the client's statement approval contacts. The config row
' supplies the email body, and any failure ends the job at once.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs

  Public Class ClientInvoiceFileGenerate
    Inherits BaseJob

#Region " Constructor "

    Public Sub New(ByVal jobExecution As Models.JobExecution)
      MyBase.New(jobExecution)
    End Sub

#End Region

#Region " BaseJob implementation "

    ''' <summary>
    ''' Each step checks its result and returns a critical error on the first failure; files
    ''' uploaded and references saved before that point stay in place.
    ''' </summary>
    Public Overrides Function Execute() As Models.JobExecutionResult

      AddInfo($"Generating Client Statement/Invoice Files ...", True)

      ' Get Config ...
      Dim config As DAL.Framework.CacheItem = APSV.DataLayer.Config.Get
      ' Both a failed read and a config that is not a single row end the job, because the
      ' statement email body is read from row 0 later.
      If Not config.Success Then
        Return JobCriticalErrorResult(config)
      ElseIf Not config.IsSingleRow Then
        Return JobCriticalErrorResult(config)
      End If


      ' 1. Load all Invoices for month not yet exported ...
      Dim cacheItem As DAL.Framework.CacheItem = APSV.DataLayer.ClientInvoice_List.Get(
        invoiceFromDate:=Nothing,
        invoiceToDate:=Nothing,
        invoiceDateFrom:=Nothing,
        invoiceDateTo:=Nothing,
        clientID:=Nothing,
        divisionID:=Nothing,
        clientCostCentreID:=Nothing,
        notInClientInvoiceFileTypeID:=Nothing,
        clientInvoiceFileTypeID:=Nothing,
        filterInvoiceStatusID:=DAL.Constants.Enums.ClientInvoiceStatus.StatementConfirmedPendingFile,
        filterList:=Nothing,
        maxQueryTimeoutSeconds:=9)
      ' Only the status filter is set, so the list holds the invoices in
      ' StatementConfirmedPendingFile, read with a 9 second query timeout; a failed read ends the
      ' job before any file is made.
      If Not cacheItem.Success Then
        Return JobCriticalErrorResult(cacheItem)
      End If

      ' Each row supplies the invoice and client IDs, client name, reference, email flag, a
      ' nullable statement version and the six section flags used below.
      For Each row As DataRow In cacheItem.Data.Rows
        ' a) Get CSV and generate File
        Dim clientInvoiceID As Integer = row.Field(Of Integer)(DAL.Silos.ClientInvoice_List.Fields.CLIENTINVOICEID)
        Dim clientID As Integer = row.Field(Of Integer)(DAL.Silos.ClientInvoice_List.Fields.CLIENTID)
        Dim clientName As String = row.Field(Of String)(DAL.Silos.ClientInvoice_List.Fields.CLIENTNAME)
        Dim invoiceRef As String = row.Field(Of String)(DAL.Silos.ClientInvoice_List.Fields.INVOICEREF)
        Dim isEmailInvoice As Boolean = row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.ISEMAILINVOICE)
        ' Read as Integer? because the version can be null; a null version makes the version test
        ' below false, so such rows skip the CSVs and only get the PDF.
        Dim clientStatementVersionNo As Integer? = row.Field(Of Integer?)(DAL.Silos.ClientInvoice_List.Fields.STATEMENTVERSIONNO)

        ' 2. If Version No is 1, then Generate Data Files as needed ...
        If clientStatementVersionNo = 1 Then

          ' Breakdown CSVs are made only when the version is exactly 1, e.g. a version 2 statement
          ' gets only a new PDF. uploadFileResult is reused by every section and read only within
          ' the section that just set it.
          Dim uploadFileResult As FileUploadHelperResult

          ' Asset Activity
          If row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.HASASSETACTIVITY) = True Then
            ' 1. Export Data ...
            Dim result As Structures.JobHelperResult = CSVReportHelper.ExportClientInvoiceLine_AssetActivity(clientInvoiceID)
            ' Each section runs only when its own flag is true and always in this fixed order; a
            ' failure in one leaves the CSVs from earlier sections of the same invoice uploaded
            ' and recorded.
            If result.IsCriticalError Then
              Return JobCriticalErrorResult(result)
            End If

            ' 2. Save the File(s) ...
            Dim filename As String = IO.Path.GetFileNameWithoutExtension(result.Information)
            ' Information holds the full path of the exported CSV; the upload gets the name
            ' without extension plus a fixed .csv, e.g. a path ending AA_12.csv gives AA_12 and
            ' .csv.
            Dim fileExt = ".csv"
            Dim filePath As String = result.Information

            ' Upload the file ...
            uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoiceBreakdown, clientID, filename, fileExt, True)

            ' CSV breakdowns are filed for the client under ClientInvoiceBreakdown, a separate
            ' subtype from the PDF statement.
            If uploadFileResult.IsCriticalError Then
              Return JobCriticalErrorResult(uploadFileResult)
            Else

              ' Save Reference in Database ...
              Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                                 clientInvoiceID:=clientInvoiceID,
                                                                                                 fileRefID:=uploadFileResult.FileRefID,
                                                                                                 isPDFFile:=False,
                                                                                                 isCSVFile:=True,
                                                                                                 isAttachment:=False)
              ' Recorded as a CSV that is not an attachment; the approval email below attaches
              ' only the PDF.
              If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
              End If

            End If
          End If

          ' Monthly Fee
          If row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.HASMONTHLYFEE) = True Then
            ' 1. Export Data ...
            Dim result As Structures.JobHelperResult = CSVReportHelper.ExportClientInvoiceLine_MonthlyFee(clientInvoiceID)
            ' Monthly fee follows the same export, upload and save steps; its CSV is filed under
            ' the same breakdown subtype as the asset activity one.
            If result.IsCriticalError Then
              Return JobCriticalErrorResult(result)
            End If

            ' 2. Save the File(s) ...
            Dim filename As String = IO.Path.GetFileNameWithoutExtension(result.Information)
            Dim fileExt = ".csv"
            Dim filePath As String = result.Information

            ' Upload the file ...
            uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoiceBreakdown, clientID, filename, fileExt, True)

            If uploadFileResult.IsCriticalError Then
              Return JobCriticalErrorResult(uploadFileResult)
            Else

              ' Save Reference in Database ...
              Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                                 clientInvoiceID:=clientInvoiceID,
                                                                                                 fileRefID:=uploadFileResult.FileRefID,
                                                                                                 isPDFFile:=False,
                                                                                                 isCSVFile:=True,
                                                                                                 isAttachment:=False)
              If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
              End If

            End If
          End If

          ' Tonnage Destroyed
          If row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.HASTONNEDESTROYED) = True Then
            ' 1. Export Data ...
            Dim result As Structures.JobHelperResult = CSVReportHelper.ExportClientInvoiceLine_TonneDestroyed(clientInvoiceID)
            ' Runs whenever the tonnes destroyed flag is set, even if earlier sections ran for
            ' this invoice, so one invoice can get several CSV file records.
            If result.IsCriticalError Then
              Return JobCriticalErrorResult(result)
            End If

            ' 2. Save the File(s) ...
            Dim filename As String = IO.Path.GetFileNameWithoutExtension(result.Information)
            Dim fileExt = ".csv"
            Dim filePath As String = result.Information

            ' Upload the file ...
            uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoiceBreakdown, clientID, filename, fileExt, True)

            If uploadFileResult.IsCriticalError Then
              Return JobCriticalErrorResult(uploadFileResult)
            Else

              ' Save Reference in Database ...
              Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                                 clientInvoiceID:=clientInvoiceID,
                                                                                                 fileRefID:=uploadFileResult.FileRefID,
                                                                                                 isPDFFile:=False,
                                                                                                 isCSVFile:=True,
                                                                                                 isAttachment:=False)
              If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
              End If

            End If
          End If

          ' Cost Plus Transport
          If row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.HASCOSTPLUSTRANSPORT) = True Then
            ' 1. Export Data ...
            Dim result As Structures.JobHelperResult = CSVReportHelper.ExportClientInvoiceLine_CostPlusTransport(clientInvoiceID)
            ' Cost plus transport uses its own export but the same upload subtype and CSV
            ' reference flags as the other sections.
            If result.IsCriticalError Then
              Return JobCriticalErrorResult(result)
            End If

            ' 2. Save the File(s) ...
            Dim filename As String = IO.Path.GetFileNameWithoutExtension(result.Information)
            Dim fileExt = ".csv"
            Dim filePath As String = result.Information

            ' Upload the file ...
            uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoiceBreakdown, clientID, filename, fileExt, True)

            If uploadFileResult.IsCriticalError Then
              Return JobCriticalErrorResult(uploadFileResult)
            Else

              ' Save Reference in Database ...
              Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                                 clientInvoiceID:=clientInvoiceID,
                                                                                                 fileRefID:=uploadFileResult.FileRefID,
                                                                                                 isPDFFile:=False,
                                                                                                 isCSVFile:=True,
                                                                                                 isAttachment:=False)
              If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
              End If

            End If
          End If

          ' Asset Storage
          If row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.HASASSETSTORAGE) = True Then
            ' 1. Export Data ...
            Dim result As Structures.JobHelperResult = CSVReportHelper.ExportClientInvoiceLine_AssetStorage(clientInvoiceID)
            ' Asset storage gives one more breakdown CSV when flagged; a failure in its export or
            ' upload skips the pallet storage section and the PDF.
            If result.IsCriticalError Then
              Return JobCriticalErrorResult(result)
            End If

            ' 2. Save the File(s) ...
            Dim filename As String = IO.Path.GetFileNameWithoutExtension(result.Information)
            Dim fileExt = ".csv"
            Dim filePath As String = result.Information

            ' Upload the file ...
            uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoiceBreakdown, clientID, filename, fileExt, True)

            If uploadFileResult.IsCriticalError Then
              Return JobCriticalErrorResult(uploadFileResult)
            Else

              ' Save Reference in Database ...
              Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                                 clientInvoiceID:=clientInvoiceID,
                                                                                                 fileRefID:=uploadFileResult.FileRefID,
                                                                                                 isPDFFile:=False,
                                                                                                 isCSVFile:=True,
                                                                                                 isAttachment:=False)
              If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
              End If

            End If
          End If

          ' Pallet Storage
          If row.Field(Of Boolean)(DAL.Silos.ClientInvoice_List.Fields.HASPALLETSTORAGE) = True Then
            ' 1. Export Data ...
            Dim result As Structures.JobHelperResult = CSVReportHelper.ExportClientInvoiceLine_PalletStorage(clientInvoiceID)
            ' Last of the six sections; after it, rows of every version join at the PDF step.
            If result.IsCriticalError Then
              Return JobCriticalErrorResult(result)
            End If

            ' 2. Save the File(s) ...
            Dim filename As String = IO.Path.GetFileNameWithoutExtension(result.Information)
            Dim fileExt = ".csv"
            Dim filePath As String = result.Information

            ' Upload the file ...
            uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoiceBreakdown, clientID, filename, fileExt, True)

            If uploadFileResult.IsCriticalError Then
              Return JobCriticalErrorResult(uploadFileResult)
            Else

              ' Save Reference in Database ...
              Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                                 clientInvoiceID:=clientInvoiceID,
                                                                                                 fileRefID:=uploadFileResult.FileRefID,
                                                                                                 isPDFFile:=False,
                                                                                                 isCSVFile:=True,
                                                                                                 isAttachment:=False)
              If Not procResult.Success Then
                Return JobCriticalErrorResult(procResult)
              End If

            End If
          End If

        End If

        ' 3. Save Invoice PDF File ...
        Dim invoiceResult As Structures.JobHelperResult
        Dim uploadInvoiceResult As FileUploadHelperResult

        ' The PDF step runs for every listed invoice regardless of version, rendering the custom
        ' invoice report to the temp folder under its SafeDocumentName plus .pdf.
        Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.ClientInvoice.Custom.Report(clientInvoiceID))
        Dim invoiceFilename As String = report.SafeDocumentName
        Dim invoiceFileExt = ".pdf"
        Dim invoiceFilePath As String = IO.Path.GetTempPath & invoiceFilename & invoiceFileExt

        ' A render failure returns the report's own error message, after any CSVs for this invoice
        ' were already uploaded and recorded.
        If Not report.SaveAsPDF(fileFullName:=invoiceFilePath) Then
          ' Error ...
          Return JobCriticalErrorResult(report.ErrorMessage)
        End If

        ' Upload the PDF file ...
        uploadInvoiceResult = FileUploadHelper.UploadFile(invoiceFilePath, DAL.Constants.Enums.FileSubType.ClientInvoiceStatement, clientID, invoiceFilename, invoiceFileExt, True)

        ' The PDF is filed under ClientInvoiceStatement, unlike the CSVs, which use the breakdown
        ' subtype.
        If uploadInvoiceResult.IsCriticalError Then
          Return JobCriticalErrorResult(uploadInvoiceResult)
        Else
          ' Kept as Integer? from the upload result and used for both the database reference and
          ' the email attachment, so both point at the same stored file.
          Dim fileRefID As Integer? = uploadInvoiceResult.FileRefID

          ' Save Reference in Database ...
          Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                             clientInvoiceID:=clientInvoiceID,
                                                                                             fileRefID:=fileRefID,
                                                                                             isPDFFile:=True,
                                                                                             isCSVFile:=False,
                                                                                             isAttachment:=True)
          ' Recorded as a PDF attachment, the only file of this invoice that is attached to the
          ' email.
          If Not procResult.Success Then
            Return JobCriticalErrorResult(procResult)
          End If

          ' Only invoices flagged for email are sent; the others end with the PDF stored and
          ' recorded.
          If isEmailInvoice Then

            ' Send Email
            AddInfo($"Emailing {invoiceRef}", True)

            ' The body is the config's statement email text, and the subject reads as client name,
            ' invoice reference and "Available for Approval" joined by dashes.
            Dim email As New EmailHelper With {
            .Body = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.CLIENTSTATEMENTEMAILTEXT),
            .Subject = $"{clientName} - {invoiceRef} - Available for Approval"
              }

            ' Get the Account Recipients for the Account ...
            Dim accountContacts As DAL.Framework.CacheItem = APSV.DataLayer.Contact_StatementApprovalContactList.Get(clientID)
            ' Recipients are the client's statement approval contacts, not the invoice recipient
            ' list; a failed read returns its extended error message.
            If Not accountContacts.Success Then
              Return JobCriticalErrorResult(accountContacts.ExtendedErrorMessage)
            End If

            email.AddRecipientData(accountContacts,
                                   DAL.Silos.Contact_StatementApprovalContactList.Fields.EMAILADDRESS,
                                   DAL.Silos.Contact_StatementApprovalContactList.Fields.CONTACTNAME,
                                   DAL.Silos.Contact_StatementApprovalContactList.Fields.ISCC)

            ' Attach the Invoice - and Data files
            invoiceResult = email.AddAttachment(fileRefID:=fileRefID)
            ' Only the PDF is attached by its FileRefID; the breakdown CSVs recorded above are not
            ' attached.
            If invoiceResult.IsCriticalError Then
              Return JobCriticalErrorResult(invoiceResult)
            End If

            ' Send the Email ...
            invoiceResult = email.Send
            ' A send failure returns the critical error; invoices handled earlier in the loop keep
            ' their files and sent emails.
            If invoiceResult.IsCriticalError Then
              Return JobCriticalErrorResult(invoiceResult)
            End If

          End If

        End If

      Next

      ' All done !
      Return JobCompletionResult

    End Function

#End Region

  End Class

End Namespace
