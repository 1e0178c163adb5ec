' Defines string keys for four tabs, four grids and their buttons. Tab values name a section, grid
' values end in Grid, and button values repeat their constant names in upper case. A button key
' that starts with a tab or grid name, such as MAIN_, ASSET_ or STOCKLOCATIONMOVEMENTGRID_,
' carries that name as its prefix.
Namespace StockLocation_DispatchPallet.Details

    Module Constants

        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_ASSET As String = "Asset"
        Public Const TAB_MOVEMENT_DISPATCHPALLET As String = "Movement_DispatchPallet"
        Public Const TAB_STOCKLOCATIONMOVEMENT_DISPATCHPALLET As String = "StockLocationMovement_DispatchPallet"

        Public Const STOCKLOCATION_DISPATCHLAYERGRID As String = "StockLocation_DispatchLayerGrid"
        Public Const ASSET_DISPATCHPALLETGRID As String = "Asset_DispatchPalletGrid"
        Public Const MOVEMENT_DISPATCHPALLETGRID As String = "Movement_DispatchPalletGrid"
        ''' <summary>
        ''' The same value, StockLocationMovementGrid, also appears in the HandlingUnit and
        ''' StockCage detail modules. Each copy is a separate Const that is compiled into its
        ''' callers, so editing one does not change the others.
        ''' </summary>
        Public Const STOCKLOCATIONMOVEMENTGRID As String = "StockLocationMovementGrid"

        Public Const PRINTLABELBUTTON As String = "PRINTLABELBUTTON"
        Public Const CLOSEDISPATCHPALLETBUTTON As String = "CLOSEDISPATCHPALLETBUTTON"

        Public Const MAIN_STOCKLOCATION_COMPLETEDISPATCHPALLETBUTTON As String = "MAIN_STOCKLOCATION_COMPLETEDISPATCHPALLETBUTTON"

        Public Const MAIN_EDITSTOCKLOCATION_MOVEBUTTON As String = "MAIN_EDITSTOCKLOCATION_MOVEBUTTON"

        Public Const MAIN_EDITDISPATCHLOADBUTTON As String = "MAIN_EDITDISPATCHLOADBUTTON"

        ''' <summary>
        ''' Each of these keys begins with the dispatch-layer grid's name in upper case, joined to
        ''' the button part by an underscore.
        ''' </summary>
        Public Const STOCKLOCATION_DISPATCHLAYERGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON As String = "STOCKLOCATION_DISPATCHLAYERGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
        Public Const STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON As String = "STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON"
        Public Const STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_UNDOCOMPLETEDISPATCHLAYERBUTTON As String = "STOCKLOCATION_DISPATCHLAYERGRID_STOCKLOCATION_UNDOCOMPLETEDISPATCHLAYERBUTTON"

        Public Const ASSET_EXPORTASSETREPORTTOEXCELBUTTON As String = "ASSET_EXPORTASSETREPORTTOEXCELBUTTON"
        Public Const ASSET_DISPATCHPALLETGRID_EDITASSETBUTTON As String = "ASSET_DISPATCHPALLETGRID_EDITASSETBUTTON"

        Public Const STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON As String = "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON"
        Public Const STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON As String = "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON"

    End Module

End Namespace
