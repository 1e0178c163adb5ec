' Tracks the cache item behind the grid's list data and an optional child cache item, and reports
' whether they can still be used.
Imports GALROREN.Common

Namespace DispatchOrderStockLocation_StockCageFull.List
  Module Grid_DATA
    Public Property CacheItem As DAL.Framework.CacheItem = Nothing
    Public Property ChildCacheItem As DAL.Framework.CacheItem = Nothing
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      ' A child item of Nothing passes the check. A child item that is set fails if it is missing
      ' from its cache or has expired, and is then cleared.
      If Not ChildCacheItem Is Nothing Then
        If Not Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheExists(ChildCacheItem.CacheItemID) Or ChildCacheItem.ExpiryDateTime <= Date.Now Then
          ChildCacheItem = Nothing
          Return False
        End If
      End If
      Return True
    End Function
  End Module
End Namespace
