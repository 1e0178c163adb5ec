' Empties the in-memory cache lists of the data-layer objects whose results can change when a
' sales order transfer line is saved or deleted, so that later reads go back to the database
' instead of returning stale rows. There are two shared entry points, one for saves and one for
' deletes. As written, both clear the same twenty-nine lists in the same order. Neither method
' keeps any state of its own.
Option Strict On

Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderTransferLine
	''' <summary>
	''' Holds only shared members, so callers invoke the methods on the class without creating an
	''' instance.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' The lists cover asset search and stocktake views, sales order headers, lists and
		''' reports, sales order line views, transfer lines and service contracts by sales order.
		''' Any other view that shows transfer-line data and is not listed here keeps serving its
		''' cached results after a save.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()
			' Each Clear empties the whole list rather than removing single entries, so every
			' cached result of that object is dropped, not just those for the order that changed.
			APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
			APSV.DataLayer.Asset_Search.CacheItemList.Clear()
			APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
			APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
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
			' The clears are independent of one another, so their order has no effect on the
			' outcome.
			APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
		End Sub

		''' <summary>
		''' Clears exactly the same lists as ExpireSaveRelatedCache, one for one. When a list is
		''' added to or removed from either method, make the same change in the other so that saves
		''' and deletes keep expiring alike.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()
			APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
			APSV.DataLayer.Asset_Search.CacheItemList.Clear()
			APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
			APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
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
			' Like every line above, this has effect only for entries cached before the call;
			' entries added afterwards stay until the next expiry.
			APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
		End Sub

	End Class

End Namespace
