Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Stocktake_CalcTotals
    ''' <summary>
    ''' Cache invalidation for the stocktake totals calculation.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Each listed silo is emptied whole, so entries for other stocktakes are dropped as well.
        ''' The list is identical to Stocktake_Cancel.CacheExpiry: the same forty-seven silos in the
        ''' same order. The clears run one by one with no lock, so readers can briefly see a mix of
        ''' emptied and still filled silos.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The clears take no argument, so the method cannot target one stocktake and empties
            ' the same set on every call. No try block wraps them: if any clear throws, the
            ' exception reaches the caller and every silo listed after it stays filled.
            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            ' Invoice lines and conveyor configuration are included alongside the stocktake,
            ' location and movement silos.
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            ' The export list is cleared right after the plain invoice line silo, so both invoice
            ' views are dropped together.
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            ' Movement silos follow. The whole list is sorted by silo name, which makes a
            ' duplicate or a gap easy to spot when an entry is added.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Movement_List.CacheItemList.Clear()
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' Stock location views are emptied here: the item lists, the stock cage lookups and
            ' the suggested dispatch pallet and stock cage silos, as well as the summary.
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
            ' Movement records per stock location follow, covering handling unit, item, pick list,
            ' report and stocktake views.
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' The stocktake silos themselves come next, both the full records and the simple and
            ' list views of each.
            APSV.DataLayer.StockTake.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            ' Stocktake stock location silos close the list, from the single record through its
            ' dispatch pallet, stock cage and location lists.
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            ' The per-location asset and item count silos are cleared last. The sub returns
            ' nothing, so if an earlier clear failed, a caller cannot tell from it which clears
            ' ran.
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
