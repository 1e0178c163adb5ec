' Declares an empty CacheExpiry class in this silo's namespace.
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ProcessingComplete_ReportList
Public Class CacheExpiry

End Class
End Namespace
