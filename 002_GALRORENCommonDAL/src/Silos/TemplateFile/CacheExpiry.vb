' Empties the cached row-sets that a template-file save or delete can make stale, for both this
' silo and FileRef_OrphanList.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.TemplateFile
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.TemplateFile.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
        Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.TemplateFile.CacheItemList.Clear()
    End Sub
End Class
End Namespace
