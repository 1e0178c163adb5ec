' Clears the cached result lists of many data-layer lookups in one call. These cover stocktakes,
' stocktake assets, items and stock locations, stock locations, stock cages, movements, dispatch
' and sales order audit trails, and conveyor configuration. Each statement calls Clear on one
' object's CacheItemList. No value passes from one statement to the next. The method takes no
' arguments and returns nothing, so a caller just invokes it after it changes data that these
' lookups read.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeStockLocation_HandlingUnit

    ''' <summary>
    ''' Holds only the shared expiry routine, so callers use it without creating an instance.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' A cached lookup that is not listed here keeps its entries until they expire, so it can
        ''' go on returning rows read before the change.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Stocktake search caches come first, then the calculated stock analysis.
            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear
            ' The conveyor configuration caches are cleared alongside the stock data.
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
            ' These are the movement lists for assets, dispatch orders, pallets, stock cages,
            ' reports and stocktakes.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.Movement_List.CacheItemList.Clear
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
            ' These are the sales order line audit trails for both the standard view and the web
            ' view.
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
            ' These are the stock location lists, including stock cage lookups and suggested
            ' pallet and cage lookups used for check-in and dispatch.
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear
            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
            ' These are the stock location movement lists for handling units, items, pick lists,
            ' reports and stocktakes.
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
            ' These are the stocktake header, asset, audit and item caches.
            APSV.DataLayer.StockTake.CacheItemList.Clear
            APSV.DataLayer.Stocktake_List.CacheItemList.Clear
            APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
            APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
            APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
            APSV.DataLayer.StocktakeItem.CacheItemList.Clear
            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
            ' These are the stocktake stock location lists and counts, ending with the temporary
            ' stock cage lookup.
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear
        End Sub

    End Class

End Namespace
