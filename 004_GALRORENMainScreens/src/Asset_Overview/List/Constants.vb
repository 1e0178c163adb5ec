' Declares list screen keys: filter data, tab and grid keys that both hold "Grid", and four button
' keys. Only the last button key carries the GRID_ prefix.
Namespace Asset_Overview.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EDITSTOCKLOCATION_COMPLETEBUTTON As String = "EDITSTOCKLOCATION_COMPLETEBUTTON"
    Public Const ASSETSTORAGE_ADDBUTTON As String = "ASSETSTORAGE_ADDBUTTON"
    Public Const ASSETSTORAGE_ENDBUTTON As String = "ASSETSTORAGE_ENDBUTTON"
    Public Const GRID_EDITASSETBUTTON As String = "GRID_EDITASSETBUTTON"

End Module

End Namespace
