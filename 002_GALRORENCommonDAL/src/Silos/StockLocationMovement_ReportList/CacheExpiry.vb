' Declares an empty CacheExpiry class for the movement report list.
Namespace Silos.StockLocationMovement_ReportList
Public Class CacheExpiry

End Class
End Namespace
