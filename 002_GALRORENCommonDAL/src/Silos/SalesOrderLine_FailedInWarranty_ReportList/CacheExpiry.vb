Option Explicit On
Option Strict On

Namespace Silos.SalesOrderLine_FailedInWarranty_ReportList
''' <summary>
''' SalesOrderLine_FailedInWarranty_ReportList cache expiry minutes.
''' </summary>
''' <remarks></remarks>
Public Class CacheExpiry

End Class
End Namespace
