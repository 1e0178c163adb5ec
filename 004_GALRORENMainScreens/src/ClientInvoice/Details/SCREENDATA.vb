' Holds the module-wide cache handle for the invoice screen and tells whether it can still be
' reused, checking it against the ClientInvoice data layer cache.
Imports GALROREN.Common.DAL.Framework

Namespace ClientInvoice.Details
    Friend Module SCREENDATA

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
            ' Both conditions are always evaluated, and a missing or expired entry clears the
            ' handle.
            If Not Common.Helpers.APSV.Datalayer.ClientInvoice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

End Namespace
