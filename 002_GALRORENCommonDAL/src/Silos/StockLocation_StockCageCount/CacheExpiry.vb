' Declares an empty CacheExpiry class in the StockLocation_StockCageCount namespace.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_StockCageCount
Public Class CacheExpiry

End Class
End Namespace
