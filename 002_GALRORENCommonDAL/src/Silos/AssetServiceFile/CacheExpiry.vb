Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.AssetServiceFile
Public Class CacheExpiry

    ''' <summary>
    ''' Empties every cached list outright rather than only entries for the changed id.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
    APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
    APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
  End Sub

    ''' <summary>
    ''' Clears the same seven lists as ExpireSaveRelatedCache.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
    APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
    APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
  End Sub


End Class
End Namespace
