' Declares an empty CacheExpiry class with no members.
Namespace Silos.StockTake_Simple

    Public Class CacheExpiry

    End Class
End Namespace
