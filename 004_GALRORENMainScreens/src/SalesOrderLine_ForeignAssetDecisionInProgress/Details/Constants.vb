' Holds the string keys for a details screen: a filter-data key, a Main tab key, a grid key and
' three button keys. Code inside this namespace can use them without qualification.
Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_MAIN As String = "Main"
        Public Const GRID As String = "Grid"

        Public Const VIEWSALESORDERLINE_FOREIGNASSETDECISIONREVIEWBUTTON As String = "VIEWSALESORDERLINE_FOREIGNASSETDECISIONREVIEWBUTTON"
        Public Const MAIN_APPLYALLBUTTON As String = "MAIN_APPLYALLBUTTON"
        Public Const GRID_VIEWACTIONTEXTBUTTON As String = "GRID_VIEWACTIONTEXTBUTTON"

    End Module

End Namespace
