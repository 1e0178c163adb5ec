' Keys for a report details screen: one tab, its grid, and two asset export button keys. The grid
' key is the tab text with "Grid" appended.
Namespace SalesOrderLine_Report.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_SALESORDERLINE_SUMMARY_REPORT As String = "SalesOrderLine_Summary_Report"
        Public Const SALESORDERLINE_SUMMARY_REPORTGRID As String = "SalesOrderLine_Summary_ReportGrid"
        Public Const EXPORTSALESORDERLINE_ASSETSUMMARYBUTTON As String = "EXPORTSALESORDERLINE_ASSETSUMMARYBUTTON"
        Public Const EXPORTSALESORDERLINE_ASSETBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_ASSETBREAKDOWNBUTTON"

    End Module

End Namespace
