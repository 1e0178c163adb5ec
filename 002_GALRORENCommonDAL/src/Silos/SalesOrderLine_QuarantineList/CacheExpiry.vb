' Declares an empty CacheExpiry class for the quarantine list.
Namespace Silos.SalesOrderLine_QuarantineList
Public Class [CacheExpiry]
    

End Class
End Namespace
