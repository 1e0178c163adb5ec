' Declares an empty class in this namespace with no members.
Namespace Silos.StockLocation_CheckInArea
Public Class CacheExpiry

End Class
End Namespace
