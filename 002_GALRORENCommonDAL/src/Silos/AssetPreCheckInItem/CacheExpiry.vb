' Empties the in-memory caches of this item's read API and of the related AssetPreCheckInItem
' list, search, export, full-list and summary readers, plus the AssetPreCheckIn list. Reads that
' follow a write then go to the database.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetPreCheckInItem
Public Class CacheExpiry

    ''' <summary>
    ''' Called from API.Save's Finally block, so it runs whether or not the save succeeded.
    ''' </summary>
    Shared Sub ExpireSaveRelatedCache()
        APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()

    End Sub


    ''' <summary>
    ''' Clears the same seven caches as ExpireSaveRelatedCache and is called from API.Delete's
    ''' Finally block.
    ''' </summary>
    Shared Sub ExpireDeleteRelatedCache()
        APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()

    End Sub
End Class
End Namespace
