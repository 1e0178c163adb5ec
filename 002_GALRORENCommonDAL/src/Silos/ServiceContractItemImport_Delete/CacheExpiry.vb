' Empties the cache lists of seven DataLayer readers. The delete API calls this after every
' Execute, whether it succeeded or failed, so results cached by those readers are discarded.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceContractItemImport_Delete
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.ServiceContractItem_InvalidImport.CacheItemList.Clear()
    APSV.DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
  End Sub
End Class
End Namespace
