' Calls Clear, in one pass with no conditions, on the shared CacheItemList of each of 195 types
' under APSV.DataLayer. These types cover the asset, check-in, invoice line, dispatch, movement,
' sales order, sales order line, service contract, service item, stock location and stocktake
' families. The class keeps no state of its own. Its one shared method works only through the
' CacheItemList member reached by each type name, so the effect reaches all code that reads those
' same members. Callers call it on the class itself, with no instance, when all of these lists
' need resetting together.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetServiceItem
''' <summary>
''' Has no fields and no instance members. Its only method is Shared, so there is no reason to
''' create a CacheExpiry object to call it.
''' </summary>
Public Class CacheExpiry


	''' <summary>
	''' Takes no arguments and returns nothing. The calls below run in the order written, with no
	''' branch, lock or exception handling. If any Clear throws, the lines after it do not run: the
	''' lists above the failing line end up cleared and those below keep their entries. While the
	''' sequence runs, code on another thread that reads these lists can find some already cleared
	''' and others not yet.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' Each line reaches CacheItemList through a type name rather than an instance, so it is a
		' shared member of that data-layer type. Clear is written without parentheses, which
		' Visual Basic allows for a call with no arguments, and adding them changes nothing. This
		' first block covers the Asset type and its variants for dispatch, editing, export,
		' listing, querying, searching, stock cages, stocktake and web use.
		APSV.DataLayer.Asset.CacheItemList.Clear
		APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
		APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
		APSV.DataLayer.Asset_Editor.CacheItemList.Clear
		APSV.DataLayer.Asset_Export.CacheItemList.Clear
		APSV.DataLayer.Asset_List.CacheItemList.Clear
		APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
		APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
		APSV.DataLayer.Asset_Query.CacheItemList.Clear
		APSV.DataLayer.Asset_Search.CacheItemList.Clear
		APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear
		APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
		APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
		APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
		APSV.DataLayer.Asset_Web.CacheItemList.Clear
		APSV.DataLayer.Asset_WebList.CacheItemList.Clear
		' Check-in data reached by unique identifier and as a list.
		APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
		APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
		' AssetEvent comes next, then the model and type decision-in-progress lists for foreign
		' and repat assets, then the four pre-check-in item lists.
		APSV.DataLayer.AssetEvent.CacheItemList.Clear
		APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
		APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
		APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
		APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
		APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
		APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
		' Clears AssetServiceFile and AssetServiceItem, the data-layer type that shares its name
		' with this namespace. The status and storage lists and reports follow.
		APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
		APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
		APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
		APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
		APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
		APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
		APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
		APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
		APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
		APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
		' Invoice line data, ClientSIMIMEI, the consignment client repat list and the destruction
		' certificate lists sit in this block.
		APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
		APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
		APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
		APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
		APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear
		APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
		APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
		APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
		APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
		' Dispatch loads, dispatch orders and the stock locations tied to dispatch orders.
		APSV.DataLayer.DispatchLoad.CacheItemList.Clear
		APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
		APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
		APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
		APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
		APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
		APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
		APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
		APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
		APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
		' No type missing from this method is touched by it. A new data-layer type with its own
		' CacheItemList needs a line of its own here if it must be reset along with the rest.
		APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear
		APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear
		' The Movement lists, covering check-in from the conveyor, processed dispatch orders,
		' dispatch pallets, stock cages, stocktake and reporting.
		APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
		APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
		APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
		APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
		APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
		APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
		APSV.DataLayer.Movement_List.CacheItemList.Clear
		APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
		APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
		APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
		' Clears the pick list item and repat import types, then SalesOrder and its add, list,
		' report, load list and search variants.
		APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
		APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
		APSV.DataLayer.SalesOrder.CacheItemList.Clear
		APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
		APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
		APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
		APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
		APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
		' The SalesOrderLine family is the largest group. It runs from SalesOrderLine through
		' SalesOrderLine_WebAuditTrail, which makes 75 of the 195 calls.
		APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
		' The four failed-warranty report lists are separate types, and each one is cleared on its
		' own line.
		APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
		' The foreign asset lists cover action text, confirmed items, decisions in progress,
		' review, dispatch or destruction, and pending items.
		APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
		' Service contract checks on sales order lines, followed by the operative and processing
		' lists.
		APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
		' The repat lists cover owner emails, actions, decisions in progress, review, dispatch or
		' destruction, transfers and summaries.
		APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
		' Service contract ID and transfer lookups, then the simple list, stock layer editor and
		' the remaining report lists for sales order lines.
		APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
		APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
		' SalesOrderLineFile and the transfer line list close out the sales order entries.
		APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
		APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
		' ServiceContract, ServiceItem and the failure category types linked to service items.
		APSV.DataLayer.ServiceContract.CacheItemList.Clear
		APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
		APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
		APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
		APSV.DataLayer.ServiceItem.CacheItemList.Clear
		APSV.DataLayer.ServiceItem_List.CacheItemList.Clear
		APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear
		APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear
		' SIMIMEI_RecoveryList is used as it stands. It is cleared the same way as every other
		' entry.
		APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
		' The StockLocation block holds 23 types, including delivery pallets, dispatch layers and
		' pallets, handling units, stock cages and stock layers, suggested locations, summary and
		' validation.
		APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
		APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
		APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
		APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
		APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
		APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
		APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
		APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
		APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
		' Visual Basic resolves identifiers without regard to case, so the mixed StockTake and
		' Stocktake spellings in these names do not need to match each other. Each name still has
		' to match an existing type, or the project will not compile.
		APSV.DataLayer.StockTake.CacheItemList.Clear
		APSV.DataLayer.Stocktake_List.CacheItemList.Clear
		APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
		APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
		APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
		APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
		APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
		APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
		APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
		APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
		APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
		' This is the last call. Reaching the end of the method means every Clear above ran
		' without throwing.
		APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear
	End Sub

End Class
End Namespace
