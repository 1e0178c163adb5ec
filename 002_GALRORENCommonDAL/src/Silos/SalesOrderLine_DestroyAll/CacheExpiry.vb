' Empties a long, fixed set of data-layer caches in one pass. It does this by calling Clear on the
' CacheItemList reached through each fully qualified type name under the APSV DataLayer path. All
' the work sits in one Shared method that keeps no state of its own: control runs straight down
' the list, one Clear per statement, and returns after the last one. No call's result feeds
' another, so the only link between statements is their order, which decides how far the sweep
' gets when a Clear throws. No call into this class has to come before it.
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.SalesOrderLine_DestroyAll
''' <summary>
''' The class declares no fields, no constructor logic and no instance members, so an instance would
''' hold nothing; callers reach its work as CacheExpiry.ExpireProcessRelatedCache without New.
''' </summary>
Public Class CacheExpiry
	''' <summary>
	''' Takes no arguments and returns nothing, so it cannot narrow the sweep to one sales order,
	''' line or asset: every listed cache is emptied on every call, whatever triggered it. Clear is
	''' called with no key, so how much each list drops is left to that list's own Clear. A caller
	''' that needs only a few caches refreshed still runs every Clear below.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		' There is no Try block, so an exception from any Clear ends the sub at that line and
		' every cache listed after it keeps its old entries. Each name is rooted with Global so
		' lookup starts at the root namespace. Without it, a namespace or type called GALROREN
		' nested inside the enclosing namespaces could capture the name and bind a different
		' member.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear
		' Each statement stands alone: it reaches one CacheItemList by its full path and calls
		' Clear as a statement. VB allows that without parentheses for a call with no arguments,
		' so writing Clear() instead changes nothing. Nothing one statement returns is used by
		' another, so the statements can be reordered freely when every Clear succeeds, and the
		' end state is the same either way.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear
		' Names that share a stem, such as Asset and AssetCheckIn_List, are distinct names in the
		' path, and nothing here relies on clearing one to empty another. Every variant therefore
		' gets its own statement. A new variant added to the data layer keeps its entries after
		' this sub runs until a matching statement is added here.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
		' The list is not limited to names about sales order lines. From here it runs through
		' stock analysis, client, invoice, config and conveyor caches, and each of them is emptied
		' on every call just like the SalesOrderLine caches further down.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear
		' Underscore-suffixed names are placed ahead of longer joined ones throughout the list:
		' Client_ comes before ClientInvoice, and ClientInvoice_Web comes before
		' ClientInvoiceGroup. That pattern shows where a new name belongs and makes a missing or
		' doubled entry easier to spot.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear
		' Config_ConveyorMode and Config_ConveyorWebDetails sit here in name order, while the
		' cache named Config on its own is cleared on the final statement, apart from the rest.
		' They are different names, and each needs its own Clear.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
		' The DispatchLoad, DispatchOrder and DispatchOrderStockLocation caches follow. No lock is
		' held across these statements, so during the sweep some caches are already empty while
		' those further down still hold entries. Code reading two related caches mid-sweep can
		' therefore find one cleared and the other not yet.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
		' The ten Movement caches from here to Movement_StocktakeList are separate from the
		' StockLocationMovement caches further down. Clearing one group does not stand in for the
		' other.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
		' PickList and PickList_List are two names, as are PickListItem and PickListItem_List, and
		' each of the four is cleared by its own statement.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear
		' RepatAssetAction_ValidImport is placed here by name order, while
		' UndoRepatAssetAction_ValidImport sits near the very end. A search by either name alone
		' will not show the other next to it.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
		' SalesOrder_Add is cleared along with the list, report and search caches. After this sub,
		' every SalesOrder name starts empty, whichever of them the calling code changed.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear
		' The SalesOrderLine caches run from here to SalesOrderLine_WebAuditTrail, 75 of them in
		' name order. SalesOrderLineFile comes after the block because underscore names sort
		' first. Finding every SalesOrderLine cache therefore means looking past the end of this
		' run.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
		' Destroyed and destruction lists sit among the dispatch, processing and repat lists. The
		' sub does not choose between them by what happened to a line; it empties all of them on
		' every call.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
		' Caches with ForeignAsset in the name are spread across the list, because placement
		' follows the leading part of the name, not the middle. The AssetModel_ and AssetType_
		' ones sit near the top, and SalesOrderLine_ProcessingForeignAssetDecisionList sits lower
		' down. Only a search by that stem finds them all.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
		' The Repat caches here are only part of that family. AssetModel_, AssetType_ and
		' ConsignmentClient_ names containing Repat sit higher up, and the two ValidImport entries
		' are apart from both.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
		' ServiceContract caches appear here under their own stem and also above as
		' SalesOrderLine_ServiceContractID, SalesOrderLine_ServiceContractTransferList and related
		' names. Each is a separate Clear.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
		' The StockLocation caches run to StockLocation_Validate. StockLocationMovement then
		' follows as its own group, and StocktakeStockLocation sits further down still. A change
		' to stock location caching means checking all three stems.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
		' VB identifiers are case-insensitive, so the StockTake and Stocktake spellings resolve
		' alike, and the order here ignores case: StockTake, Stocktake_List, StockTake_Simple,
		' Stocktake_SimpleList. A new type whose name differs from an existing one only by case
		' cannot exist beside it in the same namespace. It would be the same name to the compiler,
		' not a new cache.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
		Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear
		' UndoRepatAssetAction_ValidImport is the last entry placed by name. Anything added after
		' it breaks the order that the rest of the list keeps.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear
		' Config alone breaks the name order and is cleared last of all. On a full run nothing
		' depends on that position. If any earlier Clear throws, though, Config is among the
		' caches still holding entries, and a statement appended below it would take that place.
		Global.GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear
	End Sub
End Class
End Namespace
