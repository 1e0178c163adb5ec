' Declares filter, tab and grid keys plus one button key that starts with the grid prefix GRID_.
Namespace AssetPreCheckInItem_Summary.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_VIEWASSETPRECHECKINITEM_FULLBUTTON As String = "GRID_VIEWASSETPRECHECKINITEM_FULLBUTTON"

End Module

End Namespace
