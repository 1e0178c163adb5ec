' Declares the CacheExpiry class for SalesOrderTransferLine_ValidImport, with no members.
Namespace Silos.SalesOrderTransferLine_ValidImport
  Public Class CacheExpiry

  End Class
End Namespace
