' Empties the in-memory caches for AssetPreCheckIn, its list view and the AssetPreCheckInItem
' variants by clearing each CacheItemList reached through APSV.DataLayer. API.Save and API.Delete
' call these methods from their Finally blocks, so clearing follows every save or delete attempt.
' Both methods clear the same eight lists.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetPreCheckIn

    ''' <summary>
    ''' Manages the list of cached data that should be expired when certain events occur
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Called after a save. It clears each list entirely rather than only the entries for the
        ''' saved ID.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.AssetPreCheckIn.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Identical to ExpireSaveRelatedCache, but called after a delete.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.AssetPreCheckIn.CacheItemList.Clear()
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
