' Empties the CacheItemList of the client invoice query, query list, query file and file-ref
' orphan list data layers, so their next reads reload from the database. Save calls the first
' method and Delete the second; both clear the same four caches.
Namespace Silos.ClientInvoiceQueryFile
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
    End Sub
    Public Shared Sub ExpireDeleteRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
