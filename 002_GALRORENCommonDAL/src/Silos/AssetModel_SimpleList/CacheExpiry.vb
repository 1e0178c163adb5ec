' Declares an empty CacheExpiry class with no members.
Namespace Silos.AssetModel_SimpleList
Public Class CacheExpiry

End Class
End Namespace
