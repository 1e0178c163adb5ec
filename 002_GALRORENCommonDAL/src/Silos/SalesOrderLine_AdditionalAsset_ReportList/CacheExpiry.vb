' Declares this silo's CacheExpiry class, which has no members here.
Namespace Silos.SalesOrderLine_AdditionalAsset_ReportList
Public Class CacheExpiry

End Class
End Namespace
