' Supplies the filter, tab and grid keys of a list screen. Its three button keys each hold their
' own constant name as text, letter for letter.
Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
        Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

    End Module

End Namespace
