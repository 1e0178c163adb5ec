' Declares an empty CacheExpiry class with no members for this silo.
Namespace Silos.ClientAsset_ValbeTro_ImportCount
Public Class CacheExpiry
End Class
End Namespace
