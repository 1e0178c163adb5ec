' Clears the same 29 cached data lists on Common.Helpers.APSV.DataLayer as the CacheExpiry of
' SalesOrderTransferLine_Add, for the repatriation variant of adding transfer lines. It has no
' state and one Shared method, so callers invoke it directly on the class. Calling it twice in a
' row just finds the lists already empty.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderTransferLine_AddAllRepatriation
Public Class CacheExpiry
  ''' <summary>
  ''' Every list is emptied in full, with no key or filter, so entries for unrelated sales orders
  ''' are dropped as well.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    ' The four asset lists come first, covering dispatch processing, search and both stocktake
    ' searches.
    Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    ' Lines from here on cover sales order line views, from audit trails to repatriation and
    ' service contract transfer lists.
    Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    ' The transfer line list itself and service contracts by sales order close the set.
    Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
    Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
  End Sub
End Class
End Namespace
