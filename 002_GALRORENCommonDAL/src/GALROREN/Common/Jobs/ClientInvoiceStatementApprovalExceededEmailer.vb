Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Jobs
    ''' <summary>
    ''' Job that emails the final-limit-exceeded contacts for each invoice returned by the Status 6
    ''' list. It saves a ClientInvoiceEmail record with result ID 2 for every invoice whose email
    ''' did not fail.
    ''' </summary>
    Public Class ClientInvoiceStatementApprovalExceededEmailer
        Inherits BaseJob

#Region " Public Constructors "
        ''' <summary>
        ''' Initializes a new instance of a ClientInvoiceStatementApprovalExceededEmailer class.
        ''' </summary>
        Public Sub New(ByVal jobExecution As Models.JobExecution)
            MyBase.New(jobExecution)
        End Sub
#End Region

#Region " Public Methods "
        Public Overrides Function Execute() As GALROREN.Common.Jobs.Models.JobExecutionResult

            ' Get the ClientInvoices that have an Email Helper Result ID of Statement Approval Final Limit Exceeded and haven't got a ClientInvoiceEmail raised for that Email Helper Result ID
            Dim ClientInvoices As CacheItem = DataLayer.ClientInvoice_List.Get(FilterInvoiceStatusID:=6)
            If Not ClientInvoices.Success Then Return JobCriticalErrorResult(ClientInvoices)

            ' Loop through each ClientInvoice and deal with each one
            For Each InvoiceRow As System.Data.DataRow In ClientInvoices.Data.Rows

                ' Log the fact we're processing the Email
                AddInfo(String.Format("Emailing {0} ...", InvoiceRow.Field(Of String)(ClientInvoice_List.Fields.INVOICEREF)))

                ' Get the ClientInvoice ID
                Dim ClientInvoiceID As Integer = InvoiceRow.Field(Of Integer)(ClientInvoice_List.Fields.CLIENTINVOICEID)

                ' Send the email
                Dim EmailResult As Structures.JobHelperResult = Me.SendEmail(InvoiceRow.Field(Of Integer)(ClientInvoice_List.Fields.CLIENTID), InvoiceRow.Field(Of String)(ClientInvoice_List.Fields.INVOICEREF))

                ' See if we've had a critical error
                If EmailResult.IsCriticalError Then

                    ' Log the error and continue processing from the top of the loop
                    AddError(EmailResult.CriticalErrorMessage)
                    ' A failed send skips the save below, so no ClientInvoiceEmail record is
                    ' written for this invoice. One bad invoice does not stop the rest.
                    Continue For

                End If

                ' Record the fact that we've sent an Email
                Dim InsertResult As ProcResult = DataLayer.ClientInvoiceEmail.Save(ClientInvoiceEmailID:=Nothing, ClientInvoiceEmailTypeID:=2, ClientInvoiceID:=ClientInvoiceID)
                ' The email has already gone out at this point. If the save fails, the whole job
                ' ends, and that send plus any later invoices are left unrecorded.
                If Not InsertResult.Success Then Return JobCriticalErrorResult(InsertResult)

            Next

            ' Return the job result
            Return Me.JobCompletionResult

        End Function

        ''' <summary>
        ''' Failures come back as a critical JobHelperResult rather than an exception, so the caller
        ''' can log them and move on. True selects the final-limit contacts.
        ''' </summary>
        Private Function SendEmail(ByVal clientID As Integer, ByVal invoiceRef As String) As Structures.JobHelperResult

            ' Get all Statement Approval Contacts that should receive final limit exceeded emails for this Client
            Dim ContactList As CacheItem = DataLayer.Contact_StatementApprovalContactList.Get(clientID, True)
            If Not ContactList.Success Then Return New Structures.JobHelperResult(ContactList.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)

            ' Get the Config values for Emails
            Dim Config As CacheItem = DataLayer.Config.Get(Nothing)
            If Not Config.Success Then Return New Structures.JobHelperResult(Config.ExtendedErrorMessage, Nothing, False, Nothing, Nothing)
            ' The body is read from Rows(0), so the config must return exactly one row. Zero rows
            ' or several rows both end this send.
            If Not Config.IsSingleRow Then Return New Structures.JobHelperResult(Config.SingleRowDataErrorMessage, Nothing, False, Nothing, Nothing)

            ' Create the Email to be sent
            Dim Email As New EmailHelper(DAL.Constants.Enums.RemoteServer.ClientInvoiceEmail, Nothing) With {
                .Subject = String.Format("Statement Approval Final Limit Exceeded - {0} - {1:dd MMMM yyyy}", invoiceRef, APSV.SysDate),
                .Body = Config.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.CLIENTINVOICEAPPROVALEXCEEDEDEMAILTEXT)
            }

            ' Loop through the contact and add to the Email
            Email.AddRecipientData(ContactList, Contact_StatementApprovalContactList.Fields.EMAILADDRESS, Contact_StatementApprovalContactList.Fields.CONTACTNAME, Contact_StatementApprovalContactList.Fields.ISCC, Nothing, Nothing)

            ' Send the Email
            Return Email.Send(True, Nothing, 2)

        End Function

#End Region

    End Class
End Namespace
