' Declares a public CacheExpiry class that has no members or behaviour.
Namespace Silos.StocktakeAsset_FullList

    Public Class CacheExpiry

    End Class

End Namespace
