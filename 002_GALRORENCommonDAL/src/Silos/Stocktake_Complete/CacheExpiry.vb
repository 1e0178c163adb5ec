Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Stocktake_Complete
    ''' <summary>
    ''' Clears the caches whose rows can change when a stocktake is completed.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Every listed cache is cleared on each call, whatever stocktake was completed and whether
        ''' the procedure succeeded, so the next read of each one goes back to the database. A new
        ''' cache that depends on stocktake data must be added here, or it keeps serving old rows
        ''' until it expires. The calls run in order with no error handling, so if one throws, the
        ''' caches after it stay filled.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            'Expire fully or partially affected named caches (_Simple or other caches obtained from a DataSet holding this CacheItem).
            'Similar table structures must be included as subsets too (eg assets already in the cache, when a new asset has been created).
            'SUMMARY CACHES MUST ALWAYS BE CLEARED, because the value could be null/zero from the last pull.
            'List caches, full caches, named simple caches only need clearing if sp checks affected rows. Sps do not check for eg. itemSimple because sometimes itemSimple is a full cache row pulled with the generic cache pull sp.

            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Movement_List.CacheItemList.Clear()
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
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
            APSV.DataLayer.StockTake.CacheItemList.Clear()
            ' Stocktake_List items can be cached under a StocktakeStatusID filter. A kept item
            ' would still list the completed stocktake under its old status.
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
            ' The asset and item counts per location are derived values, so they are cleared like
            ' summaries.
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()


        End Sub
    End Class

End Namespace
