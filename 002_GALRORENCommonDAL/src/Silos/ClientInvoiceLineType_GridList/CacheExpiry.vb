' Empty class; this silo defines no cache expiry actions of its own.
Namespace Silos.ClientInvoiceLineType_GridList
  Public Class CacheExpiry

  End Class

End Namespace
