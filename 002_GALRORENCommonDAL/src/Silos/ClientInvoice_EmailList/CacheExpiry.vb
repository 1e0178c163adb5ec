' Declares an empty CacheExpiry class inside the ClientInvoice_EmailList namespace.
Namespace Silos.ClientInvoice_EmailList

Public Class CacheExpiry

End Class

End Namespace
