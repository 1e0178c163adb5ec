' Clears the cached item lists of every data-layer silo whose results may change when a stocktake
' is cancelled or the cancel is undone. Execute calls it in its Finally block, so it runs after
' every attempt, whether the procedure succeeded or failed. The silos cover stock analysis, client
' invoice lines, conveyor configuration, dispatch validation, movements, sales order audit trails,
' stock locations and their movements, and stocktakes with their assets, items and locations.
' After the clear, later reads from these silos have nothing cached to serve and must load again.
' Each clear works on its own, so the order of the calls does not matter.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Stocktake_Cancel
    Public Class CacheExpiry
        ''' <summary>
        ''' Each clear empties one silo's whole list, not only the entries for the affected
        ''' stocktake, so the next read from that silo misses the cache.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            ' Movement lists are cleared because cancelling a stocktake can change the movements
            ' recorded against it.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Movement_List.CacheItemList.Clear()
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' The stock-location silos below are cleared for the same reason, since item locations
            ' and suggestions depend on stocktake state.
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' The stocktake silos are cleared last, including the simple, full-list, audit and
            ' count views, so no stale stocktake state survives the call.
            APSV.DataLayer.StockTake.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
