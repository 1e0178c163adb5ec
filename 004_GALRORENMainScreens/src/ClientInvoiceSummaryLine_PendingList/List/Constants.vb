' Holds the filter, grid and export and view button keys for the pending summary line list
' namespace.
Namespace ClientInvoiceSummaryLine_PendingList.List
    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTCLIENTINVOICESUMMARYLINE_PENDINGLISTBUTTON As String = "EXPORTCLIENTINVOICESUMMARYLINE_PENDINGLISTBUTTON"

        ''' <summary>
        ''' This has the same suffix as a grid-row key in ClientInvoice.Details, but the GRID_
        ''' prefix makes the two values differ.
        ''' </summary>
        Public Const GRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON As String = "GRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON"
    End Module
End Namespace
