' Defines string keys for four tabs, four grids and many buttons. Tab and grid values are mixed
' case, while button values repeat their constant names in upper case. A button key that starts
' with a tab or grid name, such as MAIN_, ASSET_, MOVEMENT_STOCKCAGEASSETGRID_ or
' STOCKLOCATIONMOVEMENTGRID_, carries that name at its start.
Namespace StockLocation_StockCage.Details

    Module Constants

        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_ASSET As String = "Asset"
        Public Const TAB_MOVEMENT_STOCKCAGEASSET As String = "Movement_StockCageAsset"
        Public Const TAB_STOCKLOCATIONMOVEMENT_STOCKCAGE As String = "StockLocationMovement_StockCage"

        ''' <summary>
        ''' The stock-layer grid has no TAB_ constant that shares its stem, while the other three
        ''' grids share a stem with the Asset, Movement_StockCageAsset and StockLocationMovement tab
        ''' values.
        ''' </summary>
        Public Const STOCKLOCATION_STOCKLAYERGRID As String = "StockLocation_StockLayerGrid"
        Public Const ASSET_STOCKCAGEGRID As String = "Asset_StockCageGrid"
        Public Const MOVEMENT_STOCKCAGEASSETGRID As String = "Movement_StockCageAssetGrid"
        Public Const STOCKLOCATIONMOVEMENTGRID As String = "StockLocationMovementGrid"

        Public Const PRINTLABELBUTTON As String = "PRINTLABELBUTTON"
        Public Const CLOSESTOCKCAGEBUTTON As String = "CLOSESTOCKCAGEBUTTON"

        Public Const MAIN_EDITSTOCKLOCATION_MOVEBUTTON As String = "MAIN_EDITSTOCKLOCATION_MOVEBUTTON"
        Public Const MAIN_STOCKLOCATION_COMPLETESTOCKCAGEBUTTON As String = "MAIN_STOCKLOCATION_COMPLETESTOCKCAGEBUTTON"

        Public Const STOCKLOCATION_STOCKLAYERGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON As String = "STOCKLOCATION_STOCKLAYERGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
        Public Const STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON As String = "STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_COMPLETESTOCKLAYERBUTTON"
        Public Const STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_NOTCOMPLETESTOCKLAYERBUTTON As String = "STOCKLOCATION_STOCKLAYERGRID_STOCKLOCATION_NOTCOMPLETESTOCKLAYERBUTTON"

        ''' <summary>
        ''' These keys repeat the list module's ASSETSTORAGE_ADDBUTTON and ASSETSTORAGE_ENDBUTTON
        ''' with an ASSET_ prefix, so the values in the two modules differ.
        ''' </summary>
        Public Const ASSET_ASSETSTORAGE_ENDBUTTON As String = "ASSET_ASSETSTORAGE_ENDBUTTON"
        Public Const ASSET_ASSETSTORAGE_ADDBUTTON As String = "ASSET_ASSETSTORAGE_ADDBUTTON"

        Public Const ASSET_EXPORTASSETREPORTTOEXCELBUTTON As String = "ASSET_EXPORTASSETREPORTTOEXCELBUTTON"
        Public Const ASSET_STOCKCAGEGRID_EDITASSETBUTTON As String = "ASSET_STOCKCAGEGRID_EDITASSETBUTTON"

        ''' <summary>
        ''' This is the only key built on the stock-cage asset movement grid.
        ''' </summary>
        Public Const MOVEMENT_STOCKCAGEASSETGRID_EDITSTOCKTAKEBUTTON As String = "MOVEMENT_STOCKCAGEASSETGRID_EDITSTOCKTAKEBUTTON"

        Public Const STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON As String = "STOCKLOCATIONMOVEMENTGRID_EDITPICKLISTBUTTON"
        Public Const STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON As String = "STOCKLOCATIONMOVEMENTGRID_EDITSTOCKTAKEBUTTON"

    End Module

End Namespace
