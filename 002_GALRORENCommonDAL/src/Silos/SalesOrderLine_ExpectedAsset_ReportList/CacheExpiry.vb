Option Explicit On
Option Strict On

Namespace Silos.SalesOrderLine_ExpectedAsset_ReportList
''' <summary>
''' SalesOrderLine_ExpectedAsset_ReportList cache expiry minutes.
''' </summary>
''' <remarks></remarks>
Public Class CacheExpiry

End Class
End Namespace
