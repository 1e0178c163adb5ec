' Keeps one module-wide cache handle for the invalid-import grid and reports whether the data
' layer still holds it and it has not expired.
Imports GALROREN.Common.Helpers
Namespace StocktakeAssetAudit.Details

  Friend Module StocktakeAssetAudit_InvalidImportGrid_DATA

    ' Cache Wrapper Class
    '
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      ' An expiry time exactly equal to the current time already counts as expired.
      If APSV.DataLayer.StocktakeAssetAudit_InvalidImport.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If

    End Function

  End Module

End Namespace
