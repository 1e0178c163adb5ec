' Holds the cache handle for the stock location movement list's grid data and reports whether it
' is set, still present in DataLayer.StockLocationMovement_List and unexpired, clearing it when
' stale so the caller must fetch again.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.ITEMS.LIST
Imports GALROREN.Common.Helpers.APSV

Namespace StockLocationMovement.List

    Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If DataLayer.StockLocationMovement_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
