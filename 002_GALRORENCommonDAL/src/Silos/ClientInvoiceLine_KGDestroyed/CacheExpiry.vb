' Declares this silo's cache expiry class, which has no members.
Namespace Silos.ClientInvoiceLine_KGDestroyed


    Public Class CacheExpiry

    End Class

End Namespace
