' Holds string keys for the stock location list, covering its filter data, grid tab, grid and its
' select, refresh and edit buttons.
Namespace Stocktake_StocktakeStockLocation.List
Module Constants
    Public Const FILTER_DATA = "FILTER_DATA"
    Public Const TAB_GRID = "Grid"
    ''' <summary>
    ''' GRID has the same value as TAB_GRID, so the value alone cannot tell the tab from the grid.
    ''' </summary>
    Public Const GRID = "Grid"
    Public Const SELECTALLBUTTON = "SELECTALLBUTTON"

    Public Const REFRESHSTOCKLOCATION_STOCKCAGEMIXEDASSETBUTTON = "REFRESHSTOCKLOCATION_STOCKCAGEMIXEDASSETBUTTON"
    Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
End Module
End Namespace
