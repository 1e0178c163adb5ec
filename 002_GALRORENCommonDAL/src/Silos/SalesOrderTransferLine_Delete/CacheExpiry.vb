' Empties the cached query results of 29 data-layer silos in one call. The silos cover asset
' searches, sales orders, sales order lines, the transfer line list and service contracts by sales
' order. After it runs, the next Get on any of those silos finds no cached entry and queries the
' database again. The calls go through APSV.DataLayer, so the Imports above only bring the silo
' namespaces into scope. No state is kept here, and no call has to come first.
Imports GALROREN.Common.DAL.Silos.Asset_DispatchOrderProcessing
Imports GALROREN.Common.DAL.Silos.Asset_Search
Imports GALROREN.Common.DAL.Silos.Asset_StockTakeSearch
Imports GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch
Imports GALROREN.Common.DAL.Silos.SalesOrder
Imports GALROREN.Common.DAL.Silos.SalesOrder_Add
Imports GALROREN.Common.DAL.Silos.SalesOrder_List
Imports GALROREN.Common.DAL.Silos.SalesOrder_Report
Imports GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadList
Imports GALROREN.Common.DAL.Silos.SalesOrder_Search
Imports GALROREN.Common.DAL.Silos.SalesOrderLine
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ByAssetID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DestructionApprovalList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_List
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractTransferList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail
Imports GALROREN.Common.DAL.Silos.SalesOrderTransferLine_List
Imports GALROREN.Common.DAL.Silos.ServiceContract_BySalesOrderID
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderTransferLine_Delete
    ''' <summary>
    ''' Holds no instance state, so callers use the shared method directly without creating an
    ''' object.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears each list outright, whatever the expiry time or parameters of its entries, so
        ''' fresh and stale results are both dropped. The lists are cleared one after another rather
        ''' than in a single step, so a Get running on another thread can cache a new entry in a
        ''' list that has already been cleared. A silo not listed here, such as
        ''' SalesOrderTransferLine_InvalidImport, keeps its entries until they expire.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            ' The sales order group starts here; every list built from sales order or sales order
            ' line data is dropped along with the asset searches above.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
