' Empties the cached lists of three check-in read silos; the completion API calls it in its
' Finally block, after success or failure.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetCheckIn_Complete
    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
