' Declares an empty CacheExpiry class in the pending-list namespace.
Namespace Silos.ClientInvoiceSummaryLine_PendingList
Public Class CacheExpiry
End Class
End Namespace
