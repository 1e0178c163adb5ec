' Declares an empty class for the stock take search silo.
Namespace Silos.Asset_StockTakeSearch
Public Class CacheExpiry

End Class
End Namespace
