' Holds the grid's cached parent item and optional child item, and checks that they are still
' usable. IsValid clears any item that has expired or left its cache, so after False the caller
' must load it again.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace AssetPreCheckIn.Details

Module AssetPreCheckInGrid_DATA


    Public Property CacheItem As CacheItem
    Public Property ChildCacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' An expiry time equal to now already counts as expired.
        If Not Common.Helpers.APSV.DataLayer.AssetPreCheckIn_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' An absent child item passes, and only a present one is checked.
        If ChildCacheItem IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_List.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now Then
                ChildCacheItem = Nothing
                Return False
            End If
        End If
        Return True

    End Function

End Module

End Namespace
