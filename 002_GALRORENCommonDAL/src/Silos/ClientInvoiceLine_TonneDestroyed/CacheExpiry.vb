' Declares an empty class in this namespace.
Namespace Silos.ClientInvoiceLine_TonneDestroyed
Public Class CacheExpiry
End Class
End Namespace
