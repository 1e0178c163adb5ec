' Declares an empty class that carries no state or behaviour.
Namespace Silos.SalesOrderLine_ByDispatchLoadID
    Public Class CacheExpiry

    End Class
End Namespace
