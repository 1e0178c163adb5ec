' Declares an empty CacheExpiry class with no members or behaviour.
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceQuery_List
  Public Class CacheExpiry
  End Class
End Namespace
