' Holds the filter, grid and button keys for the client invoice line list namespace. TAB_GRID and
' GRID share the value "Grid", as in the other list namespaces.
Namespace ClientInvoiceLine.List
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' This export grid value is mixed case like the grid names, while the button values are
        ''' all upper case.
        ''' </summary>
        Public Const CLIENTINVOICELINE_EXPORTGRID As String = "ClientInvoiceLine_ExportGrid"
        Public Const EXPORTCLIENTINVOICELINEBUTTON As String = "EXPORTCLIENTINVOICELINEBUTTON"

        ''' <summary>
        ''' This has the same value as GRID_EDITCLIENTINVOICEBUTTON in ClientInvoice.List. Each
        ''' GRID_ key starts with the upper-cased GRID value and an underscore.
        ''' </summary>
        Public Const GRID_EDITCLIENTINVOICEBUTTON As String = "GRID_EDITCLIENTINVOICEBUTTON"
        Public Const GRID_EDITASSET_AUDITTRAILBUTTON As String = "GRID_EDITASSET_AUDITTRAILBUTTON"
        Public Const GRID_EDITASSET_ASSETSTORAGEBUTTON As String = "GRID_EDITASSET_ASSETSTORAGEBUTTON"
        Public Const GRID_EDITASSET_MOVEMENTBUTTON As String = "GRID_EDITASSET_MOVEMENTBUTTON"
        Public Const GRID_EDITDESTRUCTIONCERTIFICATEBUTTON As String = "GRID_EDITDESTRUCTIONCERTIFICATEBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
        Public Const GRID_EDITDISPATCHLOADBUTTON As String = "GRID_EDITDISPATCHLOADBUTTON"
    End Module
End Namespace
