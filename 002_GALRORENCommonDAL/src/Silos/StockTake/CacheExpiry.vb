' Empties the in-memory cache lists of a fixed set of data-layer objects reached through
' APSV.DataLayer, grouped around stocktakes, stock locations, stock location movements, movements,
' invoice lines, sales order line audit trails and conveyor configuration. The single shared
' method takes no arguments and keeps no state of its own, so callers need no instance and may
' call it as often as they like. Each statement works only on its own object's CacheItemList, and
' none reads a value produced by another.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockTake
Public Class CacheExpiry
    ''' <summary>
    ''' Shared, so callers can expire these caches without holding a data-layer or cache instance;
    ''' each Clear acts only on the one CacheItemList it names.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
    
     ' Stock location analysis and client invoice line caches are included along with the
     ' stocktake-specific ones.
     APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
    
     APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
    
     APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
    
     ' Conveyor mode and web detail configuration caches are cleared together with the stock data.
     APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
    
     APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
    
     ' Dispatch order and movement lists, including stocktake movements, are dropped from here on.
     APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_List.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
    
     APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
    
     ' Sales order line audit trails, both the standard and the web version, are also discarded.
     APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    
     APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    
     ' Stock location lists and suggestions follow, then the stock location movement lists.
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

     ' From here on, every stocktake, stocktake asset, stocktake item and stocktake stock location
     ' cache is cleared, including their simple, full and count variants.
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
