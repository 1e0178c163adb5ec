' Holds the filter, grid tab, grid and row delete button keys for the VAT rate list.
Namespace VatRate.List
Module Constants
    Public Const FILTER_DATA = "FILTER_DATA"
    Public Const TAB_GRID = "Grid"
    Public Const GRID = "Grid"
    Public Const GRID_DELETEBUTTON = "GRID_DELETEBUTTON"

End Module
End Namespace
