' Declares keys for filter data, the grid tab and grid, and two per-row view buttons on the grid.
Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_VIEWDISPATCHORDERBUTTON As String = "GRID_VIEWDISPATCHORDERBUTTON"
    Public Const GRID_VIEWSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON As String = "GRID_VIEWSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON"

End Module
End Namespace
