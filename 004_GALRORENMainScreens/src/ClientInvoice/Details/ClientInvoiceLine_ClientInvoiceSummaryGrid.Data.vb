' Keeps one module-level cache handle for the client invoice summary grid and reports whether it
' still points at a live, unexpired server-side cache.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Imports Sil = GALROREN.Common.DAL.Silos

Namespace ClientInvoice.Details

Module ClientInvoiceLine_ClientInvoiceSummaryGrid_DATA

  Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem

  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Get
      Return _CacheItem
    End Get
    Set(value As GALROREN.Common.DAL.Framework.CacheItem)
      _CacheItem = value
    End Set
  End Property

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    Else
      ' A missing cache entry or an expiry at or before now both clear the handle, so later checks
      ' return False without another lookup.
      If Not APSV.DataLayer.ClientInvoiceLine_ClientInvoiceSummary.CacheExists(CacheItem.CacheItemID) _
      Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function

End Module

End Namespace
