' Declares string keys for filter data, the grid and an export-to-Excel button.
Namespace SIMIMEI_Recovery.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"

End Module
End Namespace
