' Holds the cache-expiry hook the refresh API calls after each run; its body is empty.
Namespace Silos.AssetEvent_Refresh

Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

    End Sub

End Class

End Namespace
