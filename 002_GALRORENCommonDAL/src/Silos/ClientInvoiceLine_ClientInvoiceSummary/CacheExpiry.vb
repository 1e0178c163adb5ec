' Declares CacheExpiry for the invoice-summary silo; the class holds no members.
Namespace Silos.ClientInvoiceLine_ClientInvoiceSummary
Public Class CacheExpiry

End Class
End Namespace
