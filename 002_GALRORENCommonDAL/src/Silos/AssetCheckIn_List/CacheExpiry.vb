' Declares no members; this list silo's cache is emptied by the completion process's CacheExpiry.
Namespace Silos.AssetCheckIn_List
    Public Class CacheExpiry

    End Class
End Namespace
