' Declares an empty CacheExpiry class for this silo.
Namespace Silos.Manufacturer_ByModelGroupOrAssetModel
Public Class CacheExpiry
End Class
End Namespace
