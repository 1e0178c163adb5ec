' Empties, in one shared call, the CacheItemList of 228 data-layer types under
' GALROREN.Common.Helpers.APSV.DataLayer. Those types cover assets, check-in, client invoicing,
' conveyor output, dispatch loads and orders, movements, pick lists, sales orders and their lines,
' service contracts, stock locations and stocktakes, and the list ends with Config. CacheExpiry
' keeps no state of its own: all it touches are shared lists owned by those types, each reached by
' its full name. The calls run one after another on the caller's thread with no error handling, so
' the order of the lines is the order in which lists are emptied, and on failure it marks where
' emptying stops.
#Region " Imports "

Imports GALROREN.Common.DAL.Helpers

#End Region

Namespace Silos.StockLocation_DispatchPalletParentStockLocationID

''' <summary>
''' Holds a single shared method and no fields, so nothing needs an instance of it. The lists it
''' empties belong to the other data-layer types named below, not to this class or its namespace.
''' </summary>
Public Class CacheExpiry

#Region " Public Shared Methods "

	''' <summary>
	''' Takes no arguments and returns nothing, and each line calls Clear on one type's shared
	''' CacheItemList. The set is fixed by hand: a data-layer type added later with its own
	''' CacheItemList stays untouched until a line is added here for it. If any CacheItemList is
	''' Nothing, or its Clear throws, the exception leaves this method at once. Lists on earlier
	''' lines are then already empty while those on later lines keep what they held, and a caller
	''' that catches the exception and carries on works with that mixed state.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		' The plain Asset type comes first, then 15 Asset_ variants for dispatch, editing, export,
		' lists, queries, searches, stock cages, stocktake and web. Each variant is a separate
		' type reached through its own CacheItemList. Emptying Asset alone would therefore leave
		' all 15 of them as they were, which is why every one has its own line.
		GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
		' Every entry before the final Config is kept in name order, ignoring case, with the
		' underscore sorting ahead of letters. That is why Asset_WebList comes before
		' AssetCheckIn_ByUniqueIdentifier. Inserting a new type at its place in that order makes a
		' missing or repeated line easier to spot.
		GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
		' The decision-in-progress lists for asset models appear here and again for asset types,
		' consignment clients and sales order lines further down. Each is cleared by its own line,
		' so the whole set is empty only once every one of those lines has run.
		GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
		' AssetServiceItem and AssetServiceItem_List are two types with two lists. The same
		' single-record-plus-list pattern recurs for DispatchLoad, DispatchOrder, PickList,
		' PickListItem, SalesOrder, SalesOrderLine, ServiceContract, StocktakeAsset and
		' StocktakeItem, and each half needs its own line.
		GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
		' Four AssetStorage types are emptied here, and the ClientInvoiceLine_AssetStorage and
		' ClientInvoiceLine_PalletStorage lists are emptied separately a few lines below.
		GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
		' Six ClientInvoiceLine types follow: the base line, its asset-activity and storage
		' variants, and its export and report lists. Client_DispatchToClientByDispatchLoadID, just
		' above, sorts ahead of them only because its name has an underscore after Client.
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
		' Config_ConveyorMode and Config_ConveyorWebDetails are separate from the Config type
		' cleared on the last line. Emptying these two does not empty Config, nor does the reverse
		' hold.
		GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
		' The three ConveyorOutput types cover plain output and lookups by stock-cage location ID
		' and name. All three are cleared together, so none keeps a result the others have
		' dropped.
		GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
		' The three DestructionCertificate types, for the asset list, the general list and the web
		' list, are emptied one after another here. The destruction-related SalesOrderLine lists
		' come much later in the same pass.
		GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
		' DispatchLoad, its list and simple list come first. DispatchOrder_ByDispatchLoadID,
		' SalesOrderLine_ByDispatchLoadID and Client_DispatchToClientByDispatchLoadID are also
		' keyed by dispatch load, yet they sit at their own places in name order.
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
		' Six DispatchOrder types are cleared here, including the stock-cage validation list. The
		' four DispatchOrderStockLocation types that follow are separate lists even though their
		' names share the DispatchOrder prefix.
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
		' Ten Movement_ types cover asset, check-in from conveyor, dispatch order, dispatch
		' pallet, stock cage, stocktake, report and general lists. The six StockLocationMovement
		' types further down are distinct and need their own lines.
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
		' PickList and PickListItem each have a single-record type and list types, and
		' PickListItem_DispatchOrderStockLocation is one more list.
		' StockLocationMovement_PickListList, cleared later, is also distinct.
		GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
		' RepatAssetAction_ValidImport is separated from its undo counterpart,
		' UndoRepatAssetAction_ValidImport, only by name order. Both are emptied in the same pass.
		GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
		' Six SalesOrder types are cleared here, including SalesOrder_Add, which has a
		' CacheItemList of its own like the list, report, load-list and search types.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
		' SalesOrderLine variants form the longest run, 75 types from the base type through
		' SalesOrderLine_WebAuditTrail. They span audit trails, check-in, destruction, dispatch
		' approval, foreign and repatriated asset decisions, operative and processing views,
		' reports and validation. Each has its own CacheItemList, so each needs its own line.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
		' The four Failed…Warranty report lists (in, non, out and unknown) are separate types.
		' Clearing only some of them would leave the others holding their own earlier contents.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
		' The foreign-asset lists run from action text through pending summary. The matching
		' repatriated-asset lists come later in the block, so a change that touches both kinds is
		' covered only once the method reaches the later group.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
		' The operative lists include SalesOrderLine_OperativeSummarySubTotalList and
		' SalesOrderLine_OperativeSummaryTotalList as separate types. Each is cleared on its own
		' line, so both must remain if either total is to be dropped.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
		' SalesOrderLineFile follows every SalesOrderLine_ entry because the underscore sorts
		' ahead of the letter F. Despite the shared prefix, it is a separate type with its own
		' list.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
		' Four ServiceContract types are cleared here. The SalesOrderLine lists about service
		' contracts (invalid, original, required, ID and transfer) were already emptied earlier in
		' the block above.
		GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
		' SIMIMEI_RecoveryList and the earlier ClientSIMIMEI are two distinct types, each cleared
		' once in this pass.
		GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
		' Thirty-three StockLocation_ types follow, covering check-in areas, delivery and dispatch
		' pallets, dispatch and stock layers, handling units, item lists, stock cages, stocktake
		' search, suggestions, summary and validation.
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
		' StockLocation_StockCage heads eight stock-cage types, including count, label,
		' mixed-asset, search and simple lists. Each keeps its own CacheItemList and needs its own
		' line.
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
		' StockLocation_SuggestedDispatchPallet is one of three suggestion types, next to the
		' stock-cage suggestions by asset ID and for check-in, and all three are emptied in one
		' pass.
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
		' The six StockLocationMovement types sort after every StockLocation_ entry because the
		' underscore comes before M, even though their names share the same StockLocation stem.
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
		' Seventeen stocktake types close the sorted run. StockTake and Stocktake share a name
		' that differs only in case, and the sort ignores case: StockTake_Simple falls between
		' Stocktake_List and Stocktake_SimpleList.
		GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
		' The StocktakeStockLocation types include asset and item counts and a temporary
		' stock-cage location ID, and each is a separate list cleared on its own line.
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
		' UndoRepatAssetAction_ValidImport is the last entry in name order. Anything added
		' alphabetically after it belongs here, above Config.
		GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
		' Config is the only entry out of name order and is cleared after all the others. If any
		' earlier Clear throws, Config keeps what it held.
		GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear()
	End Sub

#End Region

End Class

End Namespace
