' Keys for a details screen: filter data, a Main tab, a grid, a review-view button, an apply-all
' button and a grid action-text button.
Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        Public Const GRID As String = "Grid"

        Public Const VIEWSALESORDERLINE_REPATASSETDECISIONREVIEWBUTTON As String = "VIEWSALESORDERLINE_REPATASSETDECISIONREVIEWBUTTON"
        Public Const MAIN_APPLYALLBUTTON As String = "MAIN_APPLYALLBUTTON"
        Public Const GRID_VIEWACTIONTEXTBUTTON As String = "GRID_VIEWACTIONTEXTBUTTON"

    End Module

End Namespace
