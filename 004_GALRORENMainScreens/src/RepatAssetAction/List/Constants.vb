' Declares string keys for the filter data, the grid tab, the grid and a per-row edit button.
Namespace RepatAssetAction.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"
    Public Const GRID_EDITREPATASSETACTIONBUTTON As String = "GRID_EDITREPATASSETACTIONBUTTON"

End Module
End Namespace
