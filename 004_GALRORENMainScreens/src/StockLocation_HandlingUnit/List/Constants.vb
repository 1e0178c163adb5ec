' Defines filter, tab, grid and button keys, where TAB_GRID and GRID both hold Grid.
Namespace StockLocation_HandlingUnit.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' The ADD and EXPORT keys carry no prefix, while the three GRID_ keys carry the grid key's
        ''' name in upper case.
        ''' </summary>
        Public Const ADDSTOCKLOCATION_HANDLINGUNITBUTTON As String = "ADDSTOCKLOCATION_HANDLINGUNITBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        Public Const GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON As String = "GRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"
        Public Const GRID_PRINTLABELBUTTON As String = "GRID_PRINTLABELBUTTON"
        Public Const GRID_EDITSTOCKLOCATION_MOVEBUTTON As String = "GRID_EDITSTOCKLOCATION_MOVEBUTTON"

    End Module

End Namespace
