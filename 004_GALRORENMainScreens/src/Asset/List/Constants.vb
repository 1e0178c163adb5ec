' Declares string constants for one list screen: a filter key, a tab key and a grid key that both
' hold "Grid", and three button keys.
Namespace Asset.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTASSETSREPORTBUTTON As String = "EXPORTASSETSREPORTBUTTON"
    Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

End Module

End Namespace
