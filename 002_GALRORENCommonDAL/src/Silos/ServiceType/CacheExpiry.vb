' Holds cache-expiry routines grouped by silo namespace. The ServiceType class is empty, while the
' ServiceItem_SortOrder class clears the in-memory cache lists of sixteen related data-layer
' silos. Save and Execute in the ServiceItem_SortOrder API call these from their Finally blocks,
' so clearing happens whether or not the procedure succeeded.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.ServiceType
''' <summary>
''' Declares no members, so nothing is cleared for this silo here.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
Namespace Silos.ServiceItem_SortOrder
''' <summary>
''' Both methods clear the same sixteen silo caches, so later Get calls on those silos reload from
''' the database.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Called after a sort-order save; each listed silo's whole cache is emptied, not just entries
    ''' for the saved item.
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
    ''' Called after the processing procedure runs, and clears the same set of caches as
    ''' ExpireSaveRelatedCache.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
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

End Class
End Namespace
