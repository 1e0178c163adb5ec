' Defines filter, tab and grid keys, with TAB_GRID and GRID both set to Grid, plus an export key
' and a row delete key.
Namespace StockLocation_StockLocation.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"
        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

    End Module

End Namespace
