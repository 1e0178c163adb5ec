' Defines filter, tab, grid and button string keys for a list of stock location movements.
Namespace StockLocationMovement.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        ''' <summary>
        ''' TAB_GRID and GRID share the value Grid, so any lookup keyed by these strings cannot tell
        ''' the tab from the grid.
        ''' </summary>
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTSTOCKLOCATIONMOVEMENTREPORTBUTTON As String = "EXPORTSTOCKLOCATIONMOVEMENTREPORTBUTTON"

        Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
        Public Const GRID_EDITPICKLISTBUTTON As String = "GRID_EDITPICKLISTBUTTON"
        Public Const GRID_EDITSTOCKTAKEBUTTON As String = "GRID_EDITSTOCKTAKEBUTTON"

    End Module

End Namespace
