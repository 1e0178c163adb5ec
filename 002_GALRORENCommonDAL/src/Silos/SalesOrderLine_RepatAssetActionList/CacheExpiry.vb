' Declares an empty CacheExpiry class for this silo, with no members.
Namespace Silos.SalesOrderLine_RepatAssetActionList
Public Class CacheExpiry
End Class
End Namespace
