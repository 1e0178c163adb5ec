' Holds one module-wide cache handle and tells whether it can still be reused, checking it against
' the ClientInvoiceQuery_List data layer cache.
Imports GALROREN.Common.DAL.Framework

Namespace ClientInvoice.Details
    Friend Module ClientInvoiceQueryGrid_DATA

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
            ' The non-short-circuit Or evaluates both checks, and a missing or expired entry
            ' clears the handle so later calls fail at once.
            If Not Common.Helpers.APSV.Datalayer.ClientInvoiceQuery_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
