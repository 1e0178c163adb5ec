' Declares a filter key, tab and grid keys and two button keys. TAB_GRID and GRID both hold "Grid"
' but remain separate names.
Namespace AssetCheckIn.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITASSETCHECKINBUTTON As String = "GRID_EDITASSETCHECKINBUTTON"

End Module

End Namespace
