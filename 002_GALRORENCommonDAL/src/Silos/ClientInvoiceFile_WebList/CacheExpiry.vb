' Declares an empty class in this namespace, with no members.
Namespace Silos.ClientInvoiceFile_WebList
Public Class CacheExpiry
End Class
End Namespace
