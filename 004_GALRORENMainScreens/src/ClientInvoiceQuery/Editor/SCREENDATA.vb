' Keeps the cached screen data and the "Closed By" list cache in module-level properties, so every
' editor instance shares them. IsValid reports whether both can be reused, and clears any entry
' that has gone stale.
Namespace ClientInvoiceQuery.Editor
Friend Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing
    Public Property QueryClosedByUIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' Expiry is compared with today at midnight, so an item expiring at 09:00 today still
        ' passes. Or evaluates both sides.
        If Not Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now.Date() Then
            CacheItem = Nothing
            Return False
        End If

        ' The list cache is optional, so Nothing skips this check.
        If QueryClosedByUIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(QueryClosedByUIDComboBox_CACHEITEM.CacheItemID) Or QueryClosedByUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now.Date() Then
                QueryClosedByUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module
End Namespace
