' Declares keys for filter data, the grid tab and grid, an add button and three per-row buttons:
' two edits and one undo.
Namespace SalesOrderLine_Destruction.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDSALESORDERLINE_DESTRUCTIONBUTTON As String = "ADDSALESORDERLINE_DESTRUCTIONBUTTON"

    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"
    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    Public Const GRID_UNDODESTRUCTIONBUTTON As String = "GRID_UNDODESTRUCTIONBUTTON"

End Module
End Namespace
