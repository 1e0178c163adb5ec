' Holds a selector title text and one grid select button key.
Namespace Asset_StocktakeSimple.Selector

Module Constants

    Public Const SILO_TITLE As String = "Select Asset to Stocktake Selection"
    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

End Module

End Namespace
