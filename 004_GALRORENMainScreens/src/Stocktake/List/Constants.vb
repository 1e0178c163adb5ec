' Defines filter, tab, grid and button keys. TAB_GRID and GRID share the value Grid, and the row
' button key carries the GRID_ prefix.
Namespace Stocktake.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSTOCKTAKEBUTTON As String = "ADDSTOCKTAKEBUTTON"

        Public Const GRID_EDITSTOCKTAKEBUTTON As String = "GRID_EDITSTOCKTAKEBUTTON"

    End Module

End Namespace
