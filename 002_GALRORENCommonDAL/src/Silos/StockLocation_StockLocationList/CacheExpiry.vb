' Declares an empty class with no members in this namespace.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_StockLocationList
Public Class CacheExpiry

End Class
End Namespace
