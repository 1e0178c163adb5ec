' Declares an empty class with no members or behaviour.
Namespace Silos.AssetModel_ByServiceContract
Public Class CacheExpiry

End Class
End Namespace
