' Declares an empty CacheExpiry class with no members.
Namespace Silos.AssetModel_InclUnknown
    Public Class CacheExpiry
    End Class
End Namespace
