' Clears the ValbeTro import-count cache after each validation attempt, whether or not it
' succeeded.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetImport_ValbeTro_Validate
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
