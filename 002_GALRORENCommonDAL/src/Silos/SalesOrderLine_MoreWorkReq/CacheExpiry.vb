' Declares an empty CacheExpiry class in the SalesOrderLine_MoreWorkReq namespace.
Namespace Silos.SalesOrderLine_MoreWorkReq

    Public Class CacheExpiry

    End Class

End Namespace
