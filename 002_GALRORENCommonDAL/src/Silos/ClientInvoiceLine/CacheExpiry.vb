' Declares CacheExpiry, an empty public class in the ClientInvoiceLine namespace.
Namespace Silos.ClientInvoiceLine

    Public Class CacheExpiry
    End Class

End Namespace
