' Declares an empty class with no members in this silo's namespace.
Namespace Silos.SalesOrderLoadStatus
Public Class CacheExpiry

End Class
End Namespace
