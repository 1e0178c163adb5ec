' Declares the CacheExpiry class, which has no members.
Namespace Silos.ServiceContract_BySalesOrderID
Public Class CacheExpiry

End Class
End Namespace
