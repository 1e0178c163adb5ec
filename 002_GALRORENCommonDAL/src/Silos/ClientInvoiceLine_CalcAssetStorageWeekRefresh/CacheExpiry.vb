' Holds the process-related cache expiry hook for this silo, which clears nothing.
Namespace Silos.ClientInvoiceLine_CalcAssetStorageWeekRefresh


    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class

End Namespace
