' Holds one module-wide cache handle and tells whether it can still be reused, checking it against
' the ClientInvoiceNominalBreakdown data layer cache.
Imports GALROREN.Common.DAL.Framework


Namespace ClientInvoice.Details
    Friend Module ClientInvoiceNominalBreakdownGrid_DATA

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
            ' An expiry equal to Date.Now already counts as stale, and clearing the handle makes
            ' later calls return False at the Nothing check.
            If Not Common.Helpers.APSV.Datalayer.ClientInvoiceNominalBreakdown.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
