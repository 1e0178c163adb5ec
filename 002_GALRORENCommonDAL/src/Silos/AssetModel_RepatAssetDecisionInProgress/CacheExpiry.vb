' Declares an empty CacheExpiry class with no members.
Namespace Silos.AssetModel_RepatAssetDecisionInProgress
Public Class CacheExpiry

End Class
End Namespace
