' Empties a fixed set of in-memory result caches kept by the APSV.DataLayer classes, and is kept
' alongside the DispatchOrder_Cancel silo. Everything lives in one shared, parameterless method.
' Each line reaches a CacheItemList through the class name rather than an instance, so every call
' clears process-wide shared state. No input decides what is cleared: the same 206 lists are
' emptied on every call, whatever record a caller has just changed. Later reads through those
' classes find the lists empty.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Helpers.Extensions
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchOrder_Cancel
''' <summary>
''' Has no fields or instance members; its only entry point is the shared method below, so it is
''' called on the class itself and never needs to be constructed.
''' </summary>
Public Class CacheExpiry

#Region " Methods "

	''' <summary>
	''' Takes no arguments and returns nothing, so it cannot target one order: each call empties all
	''' the lists below in full. Because the calls run in sequence, an exception thrown by any Clear
	''' ends the method early and leaves every list after that line still populated. No lock is
	''' taken here, so a concurrent reader can refill a list cleared near the top before the lists
	''' further down are reached.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		' The first call clears the list for addresses looked up by dispatch order ID, then the
		' block continues with the lists whose class names start with Asset.
		APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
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
		APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
		APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
		APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
		APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
		APSV.DataLayer.Asset_Web.CacheItemList.Clear()
		APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
		' Clears the two check-in lists, one keyed by unique identifier and one holding lists; a
		' check-in entry left in place would keep being returned until its list was cleared some
		' other way.
		APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
		APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
		APSV.DataLayer.AssetEvent.CacheItemList.Clear()
		' The two AssetModel decision-in-progress lists are cleared together here, and the
		' matching AssetType pair is cleared further down, so entries for both model and type are
		' emptied in the same call.
		APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
		APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
		' Clears all four pre-check-in item lists, the export, full, search and summary variants,
		' so none of them can keep returning entries the others no longer hold.
		APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
		APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
		APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
		APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
		' Clears the service file and service item lists here; the service contract lists are
		' cleared much later in the method, under the ServiceContract names.
		APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
		APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
		APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
		APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
		' All four AssetStorage lists are cleared, both the plain and the report variants, so
		' storage summaries and their detail lists are emptied together.
		APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
		APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
		APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
		APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
		' Clears the client and client invoice line lists, which include asset activity,
		' cost-plus-transport, export and report variants of the invoice lines.
		APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
		APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
		' Clears both conveyor config lists before the three ConveyorOutput lists, so the mode,
		' web details and outputs are all emptied in the same call.
		APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
		APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
		APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
		APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
		APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
		APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
		' Clears the destruction certificate lists: the asset list, the plain list and the web
		' list.
		APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
		APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
		APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
		' Clears the dispatch load lists and the load-to-order list before the dispatch order
		' lists that follow.
		APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
		APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
		APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
		' From here to the stock location lists, every DispatchOrder, DispatchOrderAssetType and
		' DispatchOrderStockLocation list is cleared, including the stock cage validation and the
		' layer and cage variants.
		APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
		APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
		' Clears all ten Movement lists, among them the check-in-from-conveyor,
		' dispatch-order-processed, dispatch pallet, stock cage and stocktake lists.
		APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
		APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
		APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
		APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
		APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
		APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
		APSV.DataLayer.Movement_List.CacheItemList.Clear()
		APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
		APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
		APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
		' Clears the pick list item list keyed by dispatch order stock location, then the repat
		' action import list.
		APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
		APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
		' Clears the six SalesOrder lists, covering the add, list, report, load list and search
		' variants, ahead of the long run of SalesOrderLine lists.
		APSV.DataLayer.SalesOrder.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
		' The SalesOrderLine lists run from here to the SalesOrderLineFile line: 75 of them,
		' covering check-in, destruction, dispatch approval, foreign asset, repat, service
		' contract, operative and report variants. Each is reached and cleared the same way as
		' every other list in this method.
		APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
		' Both the dispatch approval list and the undo dispatch approval list further down are
		' cleared in this one call, so neither can keep entries the other no longer has.
		APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
		' Clears the sales order line file list and the sales order transfer line list, ending the
		' sales order block.
		APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
		APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
		' Clears the four ServiceContract lists, including the one keyed by sales order ID,
		' followed by the SIM IMEI recovery list.
		APSV.DataLayer.ServiceContract.CacheItemList.Clear()
		APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
		APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
		APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
		' Clears the 24 StockLocation lists: delivery pallets, dispatch layers and pallets,
		' handling units, items, stock cages, stock layers, the suggested pallet and cage lists,
		' the summary and the validation list.
		APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
		APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
		' Clears the six StockLocationMovement lists, covering handling unit, item, pick list,
		' report and stocktake variants.
		APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
		APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
		APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
		APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
		APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
		APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
		' Clears the stocktake asset, audit and stock location lists, including the asset count
		' list, so stocktake counts are emptied along with the rows they come from.
		APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
		APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
		APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
		APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
		APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
		APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
		APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
		' The last call clears the undo repat action import list. A new DataLayer class whose
		' cache should be emptied by this method needs its own Clear line added here; nothing in
		' this method finds such lists on its own.
		APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
	End Sub

#End Region

End Class
End Namespace
