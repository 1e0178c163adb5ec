' Empties the cached lists of every data-layer class whose results can change when a stocktake
' item is saved or deleted, so their next read goes back to the database. API.Save calls the save
' method and API.Delete calls the delete method, each from a Finally block so it runs even after a
' failed call. Both methods clear the same sixteen lists, including StocktakeItem's own list, so a
' cached Get result is never served after a write. All lists are reached through the shared
' Helpers.APSV.DataLayer instance.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StocktakeItem
Public Class CacheExpiry
    ''' <summary>
    ''' Each list is cleared completely rather than only the entries for the changed item, so every
    ''' cached query of these kinds is refetched on its next read.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
        ' Clearing the list that API.Get uses makes the next Get reload from usp_GetStocktakeItem.
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Kept as a separate method with the same lists, so the set cleared after a delete can be
    ''' changed without affecting saves.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()

    End Sub
End Class
End Namespace
