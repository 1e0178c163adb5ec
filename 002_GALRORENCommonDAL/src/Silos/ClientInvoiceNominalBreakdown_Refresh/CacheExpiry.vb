' Clears nine client-invoice-related in-memory cache lists after the nominal breakdown refresh, so
' cached rows from before the refresh are not served again. For caches like the ones shown, an
' empty list means the next Get re-runs its query.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceNominalBreakdown_Refresh
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

        APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceJournal.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceNominalBreakdown.CacheItemList.Clear()

    End Sub

End Class
End Namespace
