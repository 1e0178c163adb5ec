' Declares an empty CacheExpiry class with no members in the AssetPreCheckInItem_FullList
' namespace.
Namespace Silos.AssetPreCheckInItem_FullList
Public Class CacheExpiry

End Class
End Namespace
