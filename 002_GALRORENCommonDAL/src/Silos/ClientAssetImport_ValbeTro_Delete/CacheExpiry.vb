' Clears only the ValbeTro import-count cache after each delete attempt, whether it succeeded or
' failed.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetImport_ValbeTro_Delete
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
