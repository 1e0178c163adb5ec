' Defines filter, tab, grid and grid-button keys, where TAB_GRID and GRID both hold Grid.
Namespace StockLocation_DeliveryPallet.List

    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
        Public Const GRID_EDITSTOCKLOCATION_MOVEBUTTON As String = "GRID_EDITSTOCKLOCATION_MOVEBUTTON"
        Public Const GRID_PRINTLABELBUTTON As String = "GRID_PRINTLABELBUTTON"
        ''' <summary>
        ''' The check-in key and its undo key differ only by the UNDO prefix, so any comparison on
        ''' these values must match the full text.
        ''' </summary>
        Public Const GRID_STOCKLOCATION_DELIVERYPALLETCHECKINBUTTON As String = "GRID_STOCKLOCATION_DELIVERYPALLETCHECKINBUTTON"
        Public Const GRID_UNDOSTOCKLOCATION_DELIVERYPALLETCHECKINBUTTON As String = "GRID_UNDOSTOCKLOCATION_DELIVERYPALLETCHECKINBUTTON"

    End Module

End Namespace
