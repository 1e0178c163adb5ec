' Empties the in-memory caches of this silo and of related silos after a failure category write,
' so their next reads go back to the database. API.Save calls ExpireSaveRelatedCache and
' API.Delete calls ExpireDeleteRelatedCache from their Finally blocks, so both run even when the
' write failed.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceItemFailureCategory
Public Class CacheExpiry

    ''' <summary>
    ''' Causes related caches to be destroyed when an item is saved.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Each of the eight lists is emptied in full rather than trimmed to matching entries,
        ' including this silo's own list and its _List counterpart.
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Causes related caches to be destroyed when an item is deleted.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        ' Clears exactly the same eight lists as the save path.
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
