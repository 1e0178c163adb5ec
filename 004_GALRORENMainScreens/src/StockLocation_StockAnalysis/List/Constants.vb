' Defines filter, tab, grid and button keys, with TAB_GRID and GRID sharing the value Grid.
Namespace StockLocation_StockAnalysis.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTTOEXCELBUTTON As String = "EXPORTTOEXCELBUTTON"

        Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
        Public Const GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON As String = "GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"
        Public Const GRID_EDITSTOCKTAKEBUTTON As String = "GRID_EDITSTOCKTAKEBUTTON"
        ''' <summary>
        ''' Each GRID_ value repeats its constant name exactly, so a handler matching on these
        ''' strings must use the full text, prefix included.
        ''' </summary>
        Public Const GRID_ADDSTOCKTAKESTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_ADDSTOCKTAKESTOCKLOCATION_STOCKCAGEBUTTON"

    End Module

End Namespace
