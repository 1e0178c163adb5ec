' Declares an empty class in this namespace.
Namespace Silos.ClientInvoiceNominalBreakdown
Public Class CacheExpiry
End Class
End Namespace
