' Declares CacheExpiry for the stock-location label silo; the class holds no members.
Namespace Silos.StockLocation_Label
Public Class CacheExpiry

End Class
End Namespace
