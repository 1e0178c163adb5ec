' Declares keys for filter data, the grid tab and grid, a clear-conveyor button and two per-row
' edit buttons.
Namespace SalesOrderLine_Conveyor.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const SALESORDERLINE_CLEARCONVEYORBUTTON As String = "SALESORDERLINE_CLEARCONVEYORBUTTON"

    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
    Public Const GRID_EDITSALESORDERLINE_WORKREQBUTTON As String = "GRID_EDITSALESORDERLINE_WORKREQBUTTON"

End Module
End Namespace
