' Empties, in one sequential pass, the CacheItemList of every APSV.DataLayer member listed here
' whose results can change when assets, asset storage or sales order lines are processed. These
' include asset lists and searches, asset events, asset storage reports and summaries, client
' invoice lines, dispatch movements, sales order lines in their list and editor forms, transfer
' lines and stocktake assets. The one shared method takes no arguments and keeps no state of its
' own, so any caller can run it after a write. API.Execute calls it in its Finally block, so the
' clearing happens whether the stored procedure succeeded or failed.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetStorage_Auto
''' <summary>
''' Holds only a shared method, so callers never create an instance.
''' </summary>
Public Class CacheExpiry
	''' <summary>
	''' Each Clear runs in the listed order with no exception handling. An exception from one list
	''' stops the method and leaves the lists after it with their cached items until the next call
	''' clears them.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		APSV.DataLayer.Asset.CacheItemList.Clear()
		APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
		APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
		APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
		APSV.DataLayer.Asset_Export.CacheItemList.Clear()
		APSV.DataLayer.Asset_List.CacheItemList.Clear()
		APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
		APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
		APSV.DataLayer.Asset_Query.CacheItemList.Clear()
		APSV.DataLayer.Asset_Search.CacheItemList.Clear()
		APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
		APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
		APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
		APSV.DataLayer.AssetEvent.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
		APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
		' Every sales order line variant is cleared, whether it is keyed by asset, dispatch load
		' or dispatch order, or lists check-in, destruction, foreign asset or service contract
		' state.
		APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
		' A new cache that depends on processed assets must get its own Clear line here, because
		' this method only clears the lists it names.
		APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
	End Sub
End Class
End Namespace
