' Keeps a single module-wide cache handle and reports whether it is still reusable, checked
' against the ClientInvoiceEmail data layer cache.
Imports GALROREN.Common.DAL.Framework

Namespace ClientInvoice.Details
    Friend Module ClientInvoiceEmailGrid_DATA

        Private _CacheItem As CacheItem

        Public Property CacheItem() As CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal aValue As CacheItem)
                _CacheItem = aValue
            End Set
        End Property


        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' An expiry equal to Date.Now counts as stale, and clearing the handle makes later
            ' calls return False at the Nothing check.
            If Not Common.Helpers.APSV.Datalayer.ClientInvoiceEmail.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
