' Keys for a details screen that shows one grid. A screen-level edit button key and a grid assign
' button key sit alongside the shared "Grid" text.
Namespace SalesOrderLine_OriginalServiceContract.Details

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"
        Public Const EDITSALESORDERBUTTON As String = "EDITSALESORDERBUTTON"
        Public Const GRID_ORIGINALSERVICECONTRACTASSIGNBUTTON As String = "GRID_ORIGINALSERVICECONTRACTASSIGNBUTTON"

    End Module

End Namespace
