' Declares list screen keys: filter data, tab and grid keys that both hold "Grid", one export
' button key, and two button keys with the GRID_ prefix.
Namespace Asset_MissingStockLocationID.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON As String = "GRID_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

End Module

End Namespace
