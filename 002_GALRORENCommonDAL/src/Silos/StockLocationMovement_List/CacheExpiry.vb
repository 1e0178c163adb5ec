' Declares an empty CacheExpiry class with no members or behaviour.
Namespace Silos.StockLocationMovement_List
Public Class CacheExpiry

End Class
End Namespace
