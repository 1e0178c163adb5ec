' Gives the Validate API a cache-expiry hook that clears nothing.
Namespace Silos.DispatchOrderImport_Validate

    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub
    End Class

End Namespace
