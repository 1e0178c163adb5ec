' Invalidates, in one call, the in-memory result caches of a fixed set of data-layer procs that
' read stock location, stocktake, movement, dispatch, conveyor configuration and sales order audit
' data. A single shared method walks the set and clears each proc's CacheItemList in turn,
' returning nothing and keeping no state of its own. Callers run it after a save, so the next read
' of any listed proc goes back to the database instead of serving results cached before the save.
Imports GALROREN.Common.DAL.Helpers.Extensions

Namespace Silos.StocktakeStockLocation_DispatchPallet

    ''' <summary>
    ''' Holds no instance state, so callers use the Shared method directly without creating an
    ''' instance.
    ''' </summary>
    Public Class CacheExpiry

#Region " Public methods "

        ''' <summary>
        ''' Clears all cache associated with a proc execution.
        ''' Call this method when the proc is expected to change data that is also cached. e.g. calling an AddUpdate proc etc
        ''' </summary>
        ''' <remarks>Clears even objects cached from a different execution of the proc if their parameters differ.</remarks>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each list is cleared on its own, with no lock spanning the whole sequence, so a read
            ' on another thread may refill a list already cleared before the later lists are
            ' reached. Where a CacheItemList is a BlockingCollection, as in the handling-unit API,
            ' which has no Clear member of its own, the call binds to an extension from the
            ' imported Extensions namespace.
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' Whole lists are emptied, not only entries whose parameters match the saved record,
            ' so for a cache shaped like the handling-unit API's, CacheExists returns False for
            ' every id until the proc is run and cached again.
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' Stocktake header, item and asset caches follow; a save that changes stocktake rows
            ' leaves these lists stale unless they are emptied here.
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
            ' The StocktakeStockLocation read lists, including this silo's dispatch pallet list,
            ' come last; any new proc whose cached results depend on data this save changes has to
            ' be added to the sequence, or its old results keep being served.
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
        End Sub

#End Region

    End Class

End Namespace
