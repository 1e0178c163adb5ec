' Keeps one module-wide stocktake cache handle and reports whether it can still be used.
Imports GALROREN.Common.Helpers
Namespace StocktakeAssetAudit.Details


  ' Cache Wrapper Class
  '
  Friend Module SCREENDATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If APSV.DataLayer.StockTake.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        ' Clearing the handle makes later calls return False at once, without asking the data
        ' layer again.
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If

    End Function
  End Module
End Namespace
