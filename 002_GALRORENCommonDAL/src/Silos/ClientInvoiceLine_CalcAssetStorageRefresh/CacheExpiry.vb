' Holds the expiry hook this silo's API runs after each call.
Namespace Silos.ClientInvoiceLine_CalcAssetStorageRefresh

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()


        End Sub

    End Class

End Namespace
