' Keeps the grid's shared cache entry and checks it against the full-list cache. An unknown or
' expired entry clears the reference, so later checks fail at the Nothing test.
Imports GALROREN.Common.Helpers.RENNONOR

Namespace StocktakeAsset.Details
Friend Module StocktakeAssetGrid_DATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then

            Return False
        End If

        If Not DataLayer.StocktakeAsset_FullList.CacheExists(CacheItem.CacheItemID) _
                Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
