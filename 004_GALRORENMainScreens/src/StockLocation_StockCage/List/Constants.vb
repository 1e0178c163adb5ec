' Defines filter, tab, grid and button keys, where TAB_GRID and GRID both hold Grid.
Namespace StockLocation_StockCage.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSTOCKLOCATION_STOCKCAGEBUTTON As String = "ADDSTOCKLOCATION_STOCKCAGEBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        ''' <summary>
        ''' These asset storage keys have no prefix here, whereas the stock cage details module
        ''' prefixes the same names with ASSET_.
        ''' </summary>
        Public Const ASSETSTORAGE_ADDBUTTON As String = "ASSETSTORAGE_ADDBUTTON"
        Public Const ASSETSTORAGE_ENDBUTTON As String = "ASSETSTORAGE_ENDBUTTON"

        Public Const GRID_PRINTLABELBUTTON As String = "GRID_PRINTLABELBUTTON"
        Public Const GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

    End Module

End Namespace
