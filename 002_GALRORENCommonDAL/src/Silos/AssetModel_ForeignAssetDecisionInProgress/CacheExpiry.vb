' Declares an empty class with no members for this cache set.
Namespace Silos.AssetModel_ForeignAssetDecisionInProgress
    Public Class CacheExpiry

    End Class

End Namespace
