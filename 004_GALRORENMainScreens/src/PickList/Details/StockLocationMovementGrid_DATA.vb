' Reports whether the cached stock-location-movement list for this pick list is still usable,
' clearing the entry and returning False when it is missing from the data layer's cache or has
' expired.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace PickList.Details
    Module StockLocationMovementGrid_DATA
        Public Property CacheItem As CacheItem
        Public Function IsValid(
        ) As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            If Not APSV.DataLayer().StockLocationMovement_PickListList().CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module
End Namespace
