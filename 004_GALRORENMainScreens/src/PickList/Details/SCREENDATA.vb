' Checks that the screen's main cached pick list, and any cached lookup lists for the four
' location combo boxes, are still current before they are reused. The main entry is required,
' while each combo-box entry is optional and only checked when set. Checks run in a fixed order
' and stop at the first stale entry, which is reset to Nothing so the caller reloads it.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace PickList.Details
    Module SCREENDATA
        Public Property CacheItem As CacheItem
        Public Property FromLocationIDComboBox_CACHEITEM As CacheItem
        Public Property ToLocationIDComboBox_CACHEITEM As CacheItem
        Public Property FromStockLocationIDComboBox_CACHEITEM As CacheItem
        Public Property ToStockLocationIDComboBox_CACHEITEM As CacheItem
        Public Function IsValid(
        ) As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            ' An entry whose expiry equals the current time already counts as stale because the
            ' test is <=.
            If Not APSV.DataLayer().PickList().CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' Is and = are evaluated left to right here, so this reads (X Is Nothing) = False,
            ' meaning the entry is set.
            If FromLocationIDComboBox_CACHEITEM Is Nothing = False Then
                If Not APSV.DataLayer().Location().CacheExists(FromLocationIDComboBox_CACHEITEM.CacheItemID) Or FromLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FromLocationIDComboBox_CACHEITEM = Nothing
                    ' Returning here leaves the remaining combo-box entries unchecked in this
                    ' call, so a stale one after it is only found on a later call.
                    Return False
                End If
            End If

            If ToLocationIDComboBox_CACHEITEM Is Nothing = False Then
                If Not APSV.DataLayer().Location().CacheExists(ToLocationIDComboBox_CACHEITEM.CacheItemID) Or ToLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ToLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If FromStockLocationIDComboBox_CACHEITEM Is Nothing = False Then
                If Not APSV.DataLayer().StockLocation_StockLocationList().CacheExists(FromStockLocationIDComboBox_CACHEITEM.CacheItemID) Or FromStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FromStockLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If ToStockLocationIDComboBox_CACHEITEM Is Nothing = False Then
                If Not APSV.DataLayer().StockLocation_StockLocationList().CacheExists(ToStockLocationIDComboBox_CACHEITEM.CacheItemID) Or ToStockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ToStockLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module
End Namespace
