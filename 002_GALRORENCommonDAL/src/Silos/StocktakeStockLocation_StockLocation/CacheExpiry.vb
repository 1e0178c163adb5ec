Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StocktakeStockLocation_StockLocation
''' <summary>
''' Holds only a shared method and no state, so callers invoke CacheExpiry.ExpireSaveRelatedCache
''' directly and an instance would carry nothing.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Call after a save so the next Get on each silo listed here reruns its procedure instead of
  ''' returning rows cached before the save.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' A silo whose results depend on stock, movement, dispatch or stocktake rows belongs in this
    ' list. One left out keeps serving pre-save results until its own entries expire.
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
    ' Each silo's CacheItemList is cleared on its own line, so the full search above does not
    ' cover this simple search. Nothing here catches exceptions, so a Clear that throws skips
    ' every silo after it in this list.
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
    ' The list is sorted by silo name, ignoring case. A new silo goes in at its sorted place,
    ' which also makes a silo that is listed twice easy to spot.
    GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
    ' The conveyor configuration silos are cleared with the others on every save. Leaving them out
    ' would change what a read straight after a save returns.
    GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
    ' Dispatch order validation results are cleared here as well, so a validation made right after
    ' a save reruns its procedure.
    GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
    ' Each of the seven Movement_ silos that follow, including list, report, pallet, stock cage
    ' and stocktake views, has its own list to clear.
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
    ' The audit trail and its web variant are two separate silos, so each is cleared.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    ' This starts the StockLocation_ group, which covers item, stock cage, summary and suggestion
    ' silos.
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
    ' The suggestion silos, down to StockLocation_SuggestedStockCageCheckIn, are cleared with the
    ' lists, so a suggestion made after a save is worked out again.
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
    ' The StockLocationMovement_ silos follow. Their names sort after StockLocation_ because the
    ' underscore comes before letters when case is ignored.
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
    ' The stocktake, stocktake asset and stocktake item silos, each with its list variants, are
    ' cleared next.
    GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
    ' The silos from here to the end carry the StocktakeStockLocation prefix of this class's
    ' namespace.
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
    ' This is the asset-count silo whose Get also lives in this library. Its entries would
    ' otherwise last for up to CacheExpiryMins after a save.
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
    ' The item count is cleared alongside the asset count above, so neither count can lag behind a
    ' save.
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
    ' This is the last silo in sorted order. Any silo added after it must still be placed by name.
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
  End Sub

End Class
End Namespace
