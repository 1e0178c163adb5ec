' Declares a CacheExpiry class that has no members.
Namespace Silos.StockLocation_StockCageMixedAssetList
    Public Class CacheExpiry

    End Class
End Namespace
