' Declares an empty CacheExpiry class in the summary list namespace.
Namespace Silos.SalesOrderLine_ProcessingSummaryList
Public Class CacheExpiry

End Class
End Namespace
