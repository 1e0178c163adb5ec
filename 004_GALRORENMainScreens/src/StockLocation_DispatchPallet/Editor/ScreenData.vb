' Holds the editor's shared cache items: the pallet row and the location list used by the combo
' box. IsValid checks that each is still held by the data layer and not past its expiry, and
' discards any that fail.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace StockLocation_DispatchPallet.Editor

    Friend Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property LocationIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' An expiry equal to the current time counts as expired. A missing or expired row is
            ' cleared and reported invalid.
            If Not APSV.DataLayer.StockLocation_DispatchPallet.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then CacheItem = Nothing : Return False
            ' A location list that was never loaded passes. A stale one is cleared and fails.
            If LocationIDComboBox_CACHEITEM IsNot Nothing Then
                If Not APSV.DataLayer.Location.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then LocationIDComboBox_CACHEITEM = Nothing : Return False
            End If
            Return True
        End Function


    End Module

End Namespace
