' Empties the in-memory cache lists held by a fixed set of data-layer types in one pass, so that
' none of the entries those lists held before the call remain in them afterwards. A single public
' shared method does all the work: it takes no arguments, returns nothing, and calls Clear on each
' type's CacheItemList in a fixed sequence of 118 calls. Each list is reached through a type name
' rather than an instance, so one copy is shared by all code in the application domain, and this
' class keeps no state of its own. Callers decide when to run it, because nothing here schedules
' or repeats it.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchOrder_IsUpdated
	''' <summary>
	''' The class has no fields and no instance members, so creating an instance would give nothing
	''' beyond what the shared method already offers.
	''' </summary>
	Public Class CacheExpiry
		''' <summary>
		''' Being Shared and parameterless, this can be called from anywhere without setup. Calling
		''' it twice in a row does all the work again, because nothing records that it already ran
		''' or skips a list that is already empty.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' No call passes a dispatch order ID, so each list is emptied as a whole and entries
			' for orders that did not change are dropped as well. The calls run one after another
			' with no Try block. If one Clear throws, every list after it keeps its old entries
			' and the exception reaches the caller. The Global prefix makes each name resolve from
			' the outermost namespace, so GALROREN is not read relative to the enclosing namespace
			' or the project's root namespace.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
			' The sequence is sorted by type name, with each name's underscore variants directly
			' after it, so a new call belongs at its sorted place and a duplicate is easy to spot.
			' No call here uses anything returned by an earlier one.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
			' The lists are named one by one rather than found at run time, so this sequence is
			' the complete set of caches the method affects. A type that keeps a CacheItemList but
			' is not named here is left untouched.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
			' Position in the sequence decides how much gets done when a call throws. If this
			' Clear throws, the 34 lists above it are already empty and the 83 below it still hold
			' their entries.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
			' Every call clears a whole list, so the work done here is the same 118 Clear calls
			' whichever change led to the method being run. The amount of work does not depend on
			' how many cached entries actually relate to that change.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
			' As a second worked case, a throw at this first StockLocation call leaves the 100
			' lists above it empty and the 17 below it full. Moving a line changes which lists
			' land on each side of such a failure.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
			' Only when this closing block finishes without throwing has every one of the 118
			' lists been cleared. The method returns no value, so a caller can tell a full run
			' from a partial one only by whether an exception came out.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
			' This is the last call. For a new cached type to be emptied together with the rest,
			' it needs its own line in this sequence, because the method clears nothing that is
			' not written out here.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
