' Holds the filter key, the grid tab and grid names, and the toolbar and grid-row button keys for
' the client invoice list namespace.
Namespace ClientInvoice.List
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        ''' <summary>
        ''' GRID and TAB_GRID both hold "Grid". Any comparison against one gives the same result as
        ''' against the other.
        ''' </summary>
        Public Const GRID As String = "Grid"

        Public Const ADDCLIENTINVOICE_SALESORDERBUTTON As String = "ADDCLIENTINVOICE_SALESORDERBUTTON"
        Public Const ADDCLIENTINVOICE_CLIENTINVOICEGROUPBUTTON As String = "ADDCLIENTINVOICE_CLIENTINVOICEGROUPBUTTON"
        Public Const ADDCLIENTINVOICE_MANUALBUTTON As String = "ADDCLIENTINVOICE_MANUALBUTTON"
        Public Const CLIENTINVOICE_REFRESHBUTTON As String = "CLIENTINVOICE_REFRESHBUTTON"
        Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"

        ''' <summary>
        ''' This has the same value as GRID_EDITCLIENTINVOICEBUTTON in ClientInvoiceLine.List.
        ''' </summary>
        Public Const GRID_EDITCLIENTINVOICEBUTTON As String = "GRID_EDITCLIENTINVOICEBUTTON"

    End Module
End Namespace
