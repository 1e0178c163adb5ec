' Keeps the screen's cache item in a module-wide property, and IsValid clears that item once it is
' stale.
Imports GALROREN.Common.DAL.Framework

Namespace StockLocation_MoveDeliveryPallet.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' Or, not OrElse, so ExpiryDateTime is read even when the cache check already failed.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheExists(CacheItem.CacheItemID) _
      Or CacheItem.ExpiryDateTime <= Date.Now Then

            CacheItem = Nothing

            Return False

        End If

        Return True
    End Function
End Module
End Namespace
