' Calls Clear on the whole CacheItemList of each listed data layer area rather than removing
' single entries, so every cached query in those areas is fetched again on its next use. API.Save
' and API.Delete call these shared methods from their Finally blocks, so the clearing happens
' whether or not the procedure succeeded. The delete set has all sixteen areas of the save set
' plus AssetServiceFile, ClientSIMIMEI, SalesOrderLine_AssetServiceItem and
' SalesOrderLine_LastCheckedIn, twenty in all.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceItem
Public Class CacheExpiry

  ''' <summary>
  ''' Clears the sixteen areas used after a save, ServiceItem and ServiceItem_List among them.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()

    APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
    APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.ServiceItem.CacheItemList.Clear()
    APSV.DataLayer.ServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
    APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
    APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Clears twenty areas, the save set plus four areas the save set leaves alone.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()

    APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
    APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
    APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.ServiceItem.CacheItemList.Clear()
    APSV.DataLayer.ServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
    APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
    APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
  End Sub

End Class
End Namespace
