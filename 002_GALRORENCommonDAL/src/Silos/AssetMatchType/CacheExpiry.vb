' Declares a CacheExpiry class that has no members.
Namespace Silos.AssetMatchType
Public Class CacheExpiry
End Class
End Namespace
