' Clears the single-record, by-unique-identifier and list check-in caches together, so reads after
' a save go back to the database.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckIn
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.AssetCheckIn.CacheItemList.Clear()
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
