' Declares string keys for filter data, the grid tab, the grid and its per-row delete button.
Namespace ReturnReason.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
