' Keys for a list screen with one grid. The export key and the two grid edit-button keys each hold
' exactly their own constant name as text.
Namespace SalesOrderLine_RepatAssetDecisionReview.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTREPATASSEDDECISIONREVIEWBUTTON As String = "EXPORTREPATASSEDDECISIONREVIEWBUTTON"
        Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"

    End Module

End Namespace
