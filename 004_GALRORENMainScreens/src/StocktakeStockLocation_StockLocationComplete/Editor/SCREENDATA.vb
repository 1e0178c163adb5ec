' Shares the loaded record across the screen's classes. IsValid treats a missing, evicted or
' expired cache entry as invalid and clears the stored item.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Friend Module SCREENDATA
  Friend Property CacheItem() As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    Else
      If Not Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If

      Return True
    End If
  End Function
End Module
End Namespace
