' Declares list screen keys: filter data, tab and grid keys that both hold "Grid", an add button
' key, an export button key and one grid button key.
Namespace Client.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const ADDCLIENTBUTTON As String = "ADDCLIENTBUTTON"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"

End Module

End Namespace
