Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceContractItem_Commit
''' <summary>
''' Empties the cache lists of eight DataLayer readers tied to sales order lines, service contracts
''' and service contract items. The commit API calls this after every Execute, including failed
''' ones, so those cached results are dropped each time.
''' </summary>
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
  End Sub
End Class
End Namespace
