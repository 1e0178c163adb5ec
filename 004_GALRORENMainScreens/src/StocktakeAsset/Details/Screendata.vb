' Holds the screen's shared cache entry and checks it is still usable. An unknown entry, or one
' whose expiry is at or before now, fails and clears the reference.
Imports GALROREN.Common.Helpers.RENNONOR

Namespace StocktakeAsset.Details
Friend Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        If Not DataLayer.StockTake.CacheExists(CacheItem.CacheItemID) _
                Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function
End Module
End Namespace
