' Tracks the cache entry behind the stock-location movement grid and reports whether that entry
' can still be used.
Namespace StockLocation_DispatchPallet.Details
Module StockLocationMovementGrid_DATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
        Return False
    ElseIf GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
    Else
      Return True
    End If
  End Function
End Module
End Namespace
