' Declares CacheExpiry as an empty class with no members.
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_RepatSummaryList
Public Class CacheExpiry

End Class
End Namespace
