' Declares an empty class with no members for this cache silo.
Namespace Silos.RepatAssetAction_ValidImport
Public Class CacheExpiry
End Class
End Namespace
