' Declares the keys of a report details screen: one tab with its grid, and seven export button
' keys that each hold their own name as text.
Namespace SalesOrderLine_ProcessingReport.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_SALESORDERLINE_PROCESSINGSUMMARY As String = "SalesOrderLine_ProcessingSummary"
        ''' <summary>
        ''' Derived from the tab key by appending "Grid", so "SalesOrderLine_ProcessingSummary"
        ''' gives "SalesOrderLine_ProcessingSummaryGrid".
        ''' </summary>
        Public Const SALESORDERLINE_PROCESSINGSUMMARYGRID As String = "SalesOrderLine_ProcessingSummaryGrid"
        Public Const EXPORTSALESORDERLINE_PROCESSINGBUTTON As String = "EXPORTSALESORDERLINE_PROCESSINGBUTTON"
        ''' <summary>
        ''' The six breakdown export keys share the EXPORTSALESORDERLINE_ prefix and the
        ''' BREAKDOWNBUTTON suffix. Code has to compare the whole string, not a prefix or suffix, to
        ''' tell them apart.
        ''' </summary>
        Public Const EXPORTSALESORDERLINE_CHECKEDINBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_CHECKEDINBREAKDOWNBUTTON"
        Public Const EXPORTSALESORDERLINE_CHECKINPHOTOBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_CHECKINPHOTOBREAKDOWNBUTTON"
        Public Const EXPORTSALESORDERLINE_STOCKCAGERESORTBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_STOCKCAGERESORTBREAKDOWNBUTTON"
        Public Const EXPORTSALESORDERLINE_PROCESSINGBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_PROCESSINGBREAKDOWNBUTTON"
        Public Const EXPORTSALESORDERLINE_FOREIGNASSETDECISIONBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_FOREIGNASSETDECISIONBREAKDOWNBUTTON"
        Public Const EXPORTSALESORDERLINE_DESTRUCTIONBREAKDOWNBUTTON As String = "EXPORTSALESORDERLINE_DESTRUCTIONBREAKDOWNBUTTON"

    End Module

End Namespace
