' Declares a class with no members for this report list.
Namespace Silos.SalesOrderLine_DispatchApproved_ReportList
Public Class CacheExpiry

End Class
End Namespace
