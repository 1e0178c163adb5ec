' Defines string keys for a main tab, three stock-cage or movement tabs, three grids and their
' buttons. Grid keys append Grid to a stem. Button keys built on a grid repeat that grid's key in
' upper case before the button part.
Namespace StockLocation_HandlingUnit.Details

    Module Constants

        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_STOCKLOCATION_STOCKCAGEBYHANDLINGUNIT As String = "StockLocation_StockCageByHandlingUnit"
        Public Const TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE As String = "StockLocationMovement_HandlingUnitStockCage"
        Public Const TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNIT As String = "StockLocationMovement_HandlingUnit"

        Public Const STOCKLOCATION_STOCKCAGEBYHANDLINGUNITGRID As String = "StockLocation_StockCageByHandlingUnitGrid"
        Public Const STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGEGRID As String = "StockLocationMovement_HandlingUnitStockCageGrid"
        ''' <summary>
        ''' StockLocationMovementGrid has the same name in the dispatch-pallet and stock-cage detail
        ''' modules. Each copy is a separate Const that is compiled into its callers.
        ''' </summary>
        Public Const STOCKLOCATIONMOVEMENTGRID As String = "StockLocationMovementGrid"

        Public Const PRINTLABELBUTTON As String = "PRINTLABELBUTTON"
        Public Const MAIN_EDITSTOCKLOCATION_MOVEBUTTON As String = "MAIN_EDITSTOCKLOCATION_MOVEBUTTON"
        Public Const STOCKLOCATION_STOCKCAGEBYHANDLINGUNITGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "STOCKLOCATION_STOCKCAGEBYHANDLINGUNITGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

        Public Const STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON As String = "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON"
        Public Const STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON As String = "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON"

    End Module

End Namespace
