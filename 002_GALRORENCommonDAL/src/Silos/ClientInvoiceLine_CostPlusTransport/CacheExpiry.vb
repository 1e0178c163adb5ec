' Declares this silo's CacheExpiry class, which has no members.
Namespace Silos.ClientInvoiceLine_CostPlusTransport

    Public Class CacheExpiry


    End Class

End Namespace
