' Holds the filter, grid, toolbar and grid-row button keys for the client invoice line summary
' list namespace.
Namespace ClientInvoiceLine_Summary.List
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' This carries the same string as REFRESHCLIENTINVOICELINEBUTTON in ClientInvoice.Details.
        ''' </summary>
        Public Const REFRESHCLIENTINVOICELINEBUTTON As String = "REFRESHCLIENTINVOICELINEBUTTON"
        Public Const EXPORTCLIENTINVOICELINE_SUMMARYBUTTON As String = "EXPORTCLIENTINVOICELINE_SUMMARYBUTTON"

        Public Const GRID_VIEWCLIENTINVOICELINEBUTTON As String = "GRID_VIEWCLIENTINVOICELINEBUTTON"
        Public Const GRID_VIEWCLIENTPRICEBUTTON As String = "GRID_VIEWCLIENTPRICEBUTTON"
    End Module
End Namespace
