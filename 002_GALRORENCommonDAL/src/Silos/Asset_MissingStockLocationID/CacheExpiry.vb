' Declares an empty class with no members in this namespace.
Namespace Silos.Asset_MissingStockLocationID
    Public Class CacheExpiry

    End Class
End Namespace
