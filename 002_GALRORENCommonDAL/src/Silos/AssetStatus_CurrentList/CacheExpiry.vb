' Declares an empty class with no members in this namespace.
Namespace Silos.AssetStatus_CurrentList
Public Class CacheExpiry


End Class
End Namespace
