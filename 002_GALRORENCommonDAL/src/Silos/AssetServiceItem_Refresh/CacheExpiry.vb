' Clears the cached entries of the twenty silos on APSV.DataLayer that are listed as related to
' the AssetServiceItem refresh process, by emptying each silo's CacheItemList.
' AssetServiceItem_Refresh.API calls this from the Finally block of Execute, so the clearing
' happens whether the procedure succeeded or failed.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetServiceItem_Refresh
    Public Class CacheExpiry
        ' THIS FILE HAS BEEN GENERATED - DO NOT MODIFY!
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            ' AssetServiceItem_List is among them, so its next Get finds no cache entry and runs
            ' usp_GetAssetServiceItem_List again.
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
