' Declares an empty class with no members.
Namespace Silos.SalesOrderLine_OperativeProcessingList
    Public Class CacheExpiry

    End Class
End Namespace
