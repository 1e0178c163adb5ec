' An empty class with no members; nothing in it runs.
Namespace Silos.StockLocation_StockLayerList
Public Class CacheExpiry
End Class
End Namespace
