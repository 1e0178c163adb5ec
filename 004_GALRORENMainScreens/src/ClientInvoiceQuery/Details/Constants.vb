' Holds the main tab, the file grid and its button keys, and an edit-invoice key for the client
' invoice query details namespace.
Namespace ClientInvoiceQuery.Details
    Module Constants
        Public Const TAB_MAIN As String = "Main"

        Public Const CLIENTINVOICEQUERYFILEGRID As String = "ClientInvoiceQueryFileGrid"

        Public Const EDITCLIENTINVOICEBUTTON As String = "EDITCLIENTINVOICEBUTTON"

        ''' <summary>
        ''' The prefix is the CLIENTINVOICEQUERYFILEGRID value upper-cased. This keeps these keys
        ''' distinct from the CLIENTINVOICEFILEGRID_ keys in ClientInvoice.Details.
        ''' </summary>
        Public Const CLIENTINVOICEQUERYFILEGRID_DOWNLOADFILEBUTTON As String = "CLIENTINVOICEQUERYFILEGRID_DOWNLOADFILEBUTTON"
        Public Const CLIENTINVOICEQUERYFILEGRID_VIEWFILEBUTTON As String = "CLIENTINVOICEQUERYFILEGRID_VIEWFILEBUTTON"
        Public Const CLIENTINVOICEQUERYFILEGRID_DELETEBUTTON As String = "CLIENTINVOICEQUERYFILEGRID_DELETEBUTTON"

    End Module
End Namespace
