' Declares string keys for filter data, the grid tab and grid, and two per-row edit buttons.
Namespace SalesOrderLine_AssetSerialNo.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

End Module
End Namespace
