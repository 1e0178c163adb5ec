' Declares an empty class for the group type namespace, without members.
Namespace Silos.ClientInvoiceGroupType
Public Class CacheExpiry
End Class
End Namespace
