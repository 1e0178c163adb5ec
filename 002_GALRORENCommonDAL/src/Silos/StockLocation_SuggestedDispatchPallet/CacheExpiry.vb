' Declares an empty CacheExpiry class with no members or behavior.
Namespace Silos.StockLocation_SuggestedDispatchPallet

Public Class CacheExpiry

End Class

End Namespace
