' Declares an empty CacheExpiry class in this silo's namespace, with no members.
Namespace Silos.SalesOrderLine_FailedNonWarranty_ReportList
Public Class CacheExpiry
End Class
End Namespace
