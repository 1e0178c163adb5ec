' Holds the filter, grid tab and grid names, an add key, and grid-row edit and delete keys for the
' invoice line type list namespace.
Namespace DebitCreditInvoiceLineType.List
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"


        Public Const ADDDEBITCREDITINVOICELINETYPEBUTTON As String = "ADDDEBITCREDITINVOICELINETYPEBUTTON"

        Public Const GRID_EDITDEBITCREDITINVOICELINETYPEBUTTON As String = "GRID_EDITDEBITCREDITINVOICELINETYPEBUTTON"

        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

    End Module
End Namespace
