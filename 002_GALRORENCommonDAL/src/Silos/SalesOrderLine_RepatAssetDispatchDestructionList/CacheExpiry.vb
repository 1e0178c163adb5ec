' Declares an empty cache-expiry class for this list.
Imports Newtonsoft.Json

Namespace Silos.SalesOrderLine_RepatAssetDispatchDestructionList
Public Class CacheExpiry

End Class
End Namespace
