' Declares keys for a details screen with two tabs, each paired with a grid, plus three export
' button keys. It has no plain GRID or TAB_GRID key.
Namespace SalesOrderLine_OperativeSummary.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_SALESORDERLINE_OPERATIVESUMMARYTOTAL As String = "SalesOrderLine_OperativeSummaryTotal"
        Public Const TAB_SALESORDERLINE_OPERATIVESUMMARYSUBTOTAL As String = "SalesOrderLine_OperativeSummarySubTotal"
        ''' <summary>
        ''' Each grid key is its tab key with "Grid" appended. For example,
        ''' "SalesOrderLine_OperativeSummaryTotal" becomes
        ''' "SalesOrderLine_OperativeSummaryTotalGrid", and the SubTotal pair follows the same
        ''' pattern.
        ''' </summary>
        Public Const SALESORDERLINE_OPERATIVESUMMARYTOTALGRID As String = "SalesOrderLine_OperativeSummaryTotalGrid"
        Public Const SALESORDERLINE_OPERATIVESUMMARYSUBTOTALGRID As String = "SalesOrderLine_OperativeSummarySubTotalGrid"
        Public Const EXPORTSALESORDERLINE_OPERATIVESUMMARYTOTALBUTTON As String = "EXPORTSALESORDERLINE_OPERATIVESUMMARYTOTALBUTTON"
        Public Const EXPORTSALESORDERLINE_OPERATIVESUMMARYSUBTOTALBUTTON As String = "EXPORTSALESORDERLINE_OPERATIVESUMMARYSUBTOTALBUTTON"
        Public Const EXPORTSALESORDERLINE_OPERATIVEPROCESSINGBUTTON As String = "EXPORTSALESORDERLINE_OPERATIVEPROCESSINGBUTTON"

    End Module

End Namespace
