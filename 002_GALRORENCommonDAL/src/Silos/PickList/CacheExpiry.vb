' Empties the caches of the pick list, pick list item and stock location movement data sets after
' a pick list save. Those cached results could be stale once a save has run.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.PickList

  Public Class CacheExpiry

    ''' <summary>
    ''' Clears ten caches on the shared data layer. The next Get on each of them will refetch from
    ''' the database.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      APSV.DataLayer.PickList.CacheItemList.Clear()
      APSV.DataLayer.PickList_List.CacheItemList.Clear()
      APSV.DataLayer.PickListItem.CacheItemList.Clear()
      APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
      APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
      APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
      APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
      APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
      APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
      APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
