' Emails client invoices as a job. It loads the config row for the email body text and the list of
' invoices ready to email. For each invoice it renders a PDF to the temp folder, uploads it and
' records it as an invoice file. Invoices flagged for email are then sent to their invoice
' recipients with the uploaded PDF attached, marked as sent, and have their sales order line
' invoice status and nominal breakdown updated. The first failure at any step returns a critical
' error and stops the loop.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace Global.GALROREN.Common.Jobs

  Public Class ClientInvoiceEmailer
    Inherits BaseJob

#Region " Constructor "

    Public Sub New(ByVal jobExecution As Models.JobExecution)
      MyBase.New(jobExecution)
    End Sub

#End Region

#Region " BaseJob implementation "

    Public Overrides Function Execute() As Models.JobExecutionResult

      AddInfo($"Emailing Client Invoices ...", True)

      ' Get Config ...
      Dim config As DAL.Framework.CacheItem = APSV.DataLayer.Config.Get
      ' The config row must be read and be unique because the email body is read from row 0 inside
      ' the loop.
      If Not config.Success Then
        Return JobCriticalErrorResult(config)
      ElseIf Not config.IsSingleRow Then
        Return JobCriticalErrorResult(config)
      End If

      ' 1. Load all Invoices ready to email ...
      Dim cacheItem As DAL.Framework.CacheItem = APSV.DataLayer.ClientInvoice_EmailList.Get
      If Not cacheItem.Success Then
        Return JobCriticalErrorResult(cacheItem)
      End If

      ' Invoices are handled one at a time; a failure part way returns at once, so earlier
      ' invoices keep their uploads, emails and status changes while later ones are not touched.
      For Each row As DataRow In cacheItem.Data.Rows
        ' a) Get PDF and generate File
        Dim clientInvoiceID As Integer = row.Field(Of Integer)(DAL.Silos.ClientInvoice_EmailList.Fields.CLIENTINVOICEID)
        Dim clientID As Integer = row.Field(Of Integer)(DAL.Silos.ClientInvoice_EmailList.Fields.CLIENTID)
        Dim invoiceRef As String = row.Field(Of String)(DAL.Silos.ClientInvoice_EmailList.Fields.INVOICEREF)
        Dim clientName As String = row.Field(Of String)(DAL.Silos.ClientInvoice_EmailList.Fields.CLIENTNAME)
        Dim isEmailInvoice As Boolean = row.Field(Of Boolean)(DAL.Silos.ClientInvoice_EmailList.Fields.ISEMAILINVOICE)

        Dim uploadFileResult As New FileUploadHelperResult

        ' 2. Save Invoice File ...

        Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New Reports.ClientInvoice.Custom.Report(clientInvoiceID))
        Dim filename As String = report.SafeDocumentName
        Dim fileExt = ".pdf"
        ' The PDF goes to the temp folder, named by the report's SafeDocumentName plus .pdf; the
        ' same name and extension are then passed to the upload.
        Dim filePath As String = IO.Path.GetTempPath & filename & fileExt

        If Not report.SaveAsPDF(fileFullName:=filePath) Then
          ' Error ...
          Return JobCriticalErrorResult(report.ErrorMessage)
        End If

        ' Upload the file ...
        uploadFileResult = FileUploadHelper.UploadFile(filePath, DAL.Constants.Enums.FileSubType.ClientInvoice, clientID, filename, fileExt, True)

        ' The file reference is saved for every invoice in the list, whether or not it is emailed.
        If uploadFileResult.IsCriticalError Then
          Return JobCriticalErrorResult(uploadFileResult)
        Else

          ' Save Reference in Database ...
          Dim procResult As DAL.Framework.ProcResult = APSV.DataLayer.ClientInvoiceFile.Save(clientInvoiceFileID:=Nothing,
                                                                                             clientInvoiceID:=clientInvoiceID,
                                                                                             fileRefID:=uploadFileResult.FileRefID,
                                                                                             isPDFFile:=True,
                                                                                             isCSVFile:=True,
                                                                                             isAttachment:=True)
          If Not procResult.Success Then
            Return JobCriticalErrorResult(procResult)
          End If

          ' Invoices not flagged for email stop once the file is stored; the sent, status and
          ' breakdown updates below are not run for them.
          If isEmailInvoice Then

            ' Send Email
            AddInfo($"Emailing {invoiceRef}", True)

            Dim email As New EmailHelper With {
            .Body = config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.CLIENTINVOICEEMAILTEXT),
            .Subject = $"{clientName} - Invoice - {invoiceRef}"
              }

            ' Get the Account Recipients for the Account ...
            Dim invoiceRecipients As DAL.Framework.CacheItem = APSV.DataLayer.Contact_InvoiceRecipientList.Get(clientID)
            If Not invoiceRecipients.Success Then
              Return JobCriticalErrorResult(invoiceRecipients.ExtendedErrorMessage)
            End If

            ' Recipients come from the client's invoice recipient list, with the name and IsCC
            ' columns passed along for each contact.
            email.AddRecipientData(invoiceRecipients,
                                   DAL.Silos.Contact_InvoiceRecipientList.Fields.EMAILADDRESS,
                                   DAL.Silos.Contact_InvoiceRecipientList.Fields.CONTACTNAME,
                                   DAL.Silos.Contact_InvoiceRecipientList.Fields.ISCC)

            ' Attach the Invoice file
            Dim sendResult As Structures.JobHelperResult = email.AddAttachment(fileRefID:=uploadFileResult.FileRefID)
            ' The attachment is added by the FileRefID returned from the upload rather than by the
            ' temp file path.
            If sendResult.IsCriticalError Then
              Return JobCriticalErrorResult(sendResult)
            End If

            ' Send the Email ...
            sendResult = email.Send()
            If sendResult.IsCriticalError Then
              Return JobCriticalErrorResult(sendResult)
            End If

            ' Mark the Invoice as Sent ...
            procResult = APSV.DataLayer.ClientInvoice_InvoiceSent.Execute(clientInvoiceID)
            ' The invoice is marked sent only after the email succeeds; a failure from here on
            ' returns after the email has already gone out.
            If Not procResult.Success Then
              Return JobCriticalErrorResult(procResult)
            End If

            ' Might as well update the SalesOrderLineInvoiceStatusID too ...
            procResult = APSV.DataLayer.SalesOrderLine_SalesOrderLineInvoiceStatusID.Execute(clientInvoiceID)
            If Not procResult.Success Then
              Return JobCriticalErrorResult(procResult)
            End If

            ' Finally, set NB as values in a DB (see SQL ClientInvoiceNominalBreakdown_Refresh) for later export in CSV file ...
            procResult = APSV.DataLayer.ClientInvoiceNominalBreakdown_Refresh.Execute(clientInvoiceID)
            ' These three updates run in this order for each emailed invoice; the breakdown
            ' refresh stores values for a later CSV export.
            If Not procResult.Success Then
              Return JobCriticalErrorResult(procResult)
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
