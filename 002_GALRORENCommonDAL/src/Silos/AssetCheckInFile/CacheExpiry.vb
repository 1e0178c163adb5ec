' Clears the orphan file reference list cache after an AssetCheckInFile save.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckInFile
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
