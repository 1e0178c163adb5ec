' Declares no members; this silo's cached lookups are emptied by AssetCheckIn_Complete's
' CacheExpiry.
Namespace Silos.AssetCheckIn_ByUniqueIdentifier
    Public Class CacheExpiry

    End Class
End Namespace
