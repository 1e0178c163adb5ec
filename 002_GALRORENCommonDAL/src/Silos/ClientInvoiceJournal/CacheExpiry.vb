' Empty; no cache-expiry routines are defined for invoice journals.
Namespace Silos.ClientInvoiceJournal
Public Class CacheExpiry
End Class
End Namespace
