' Empties the cached item lists held by a long run of APSV.DataLayer types. These include the
' Asset, AssetCheckIn, AssetStorage, ClientInvoiceLine, DispatchLoad, DispatchOrder, Movement,
' RepatAssetAction, SalesOrder, SalesOrderLine, ServiceContract, StockLocation and Stocktake
' families. A single shared method does all the work; it takes no input, returns nothing and keeps
' no state of its own. The only state touched is each data-layer type's CacheItemList, reached
' through the type name rather than through an instance, so one call affects every reader of those
' lists. Callers choose when to run it, and nothing in this class ties it to a particular moment.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Asset_UpdateAssetType
	''' <summary>
	''' Holds no fields, and its one member is Shared, so callers use
	''' CacheExpiry.ExpireProcessRelatedCache() without creating an instance.
	''' </summary>
	Public Class CacheExpiry

#Region " Methods "

		''' <summary>
		''' Clears the lists one statement at a time, top to bottom, with no lock and no Try block
		''' around them. While the call is running, another thread can see some lists already empty
		''' and later ones still holding items. If any Clear raises an exception, it propagates
		''' straight to the caller, and every list below the failing line keeps its contents.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			' The statements are kept in type-name order, which makes a repeated or forgotten type
			' easy to spot when the list is edited; a type written twice would simply be cleared
			' twice.
			APSV.DataLayer.Asset.CacheItemList.Clear()
			APSV.DataLayer.Asset_AssetSerialNoSearch.CacheItemList.Clear()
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
			' A data-layer type whose list is not named somewhere in this method keeps whatever it
			' held before the call. Adding a new cached type in this area therefore means adding
			' its Clear line here as well.
			APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
			APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
			APSV.DataLayer.AssetEvent.CacheItemList.Clear()
			APSV.DataLayer.AssetInstance.CacheItemList.Clear()
			' The AssetModel decision-in-progress lists are emptied here, and the matching
			' AssetType ones further down, so both variants are emptied by the same call.
			APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
			APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
			' The export, full, search and summary forms of the pre-check-in items are each
			' cleared by their own statement; leaving one out would leave that form untouched.
			APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
			APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
			APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
			APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
			APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
			APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
			APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
			' The current-status list and the storage lists, including their report and summary
			' forms, are emptied next, before any of the invoice lists.
			APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
			APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
			APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
			APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
			APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
			APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
			APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
			' All ClientInvoiceLine variants, together with the pending summary list, are emptied
			' in one run, so after the call none of them holds items from before it.
			APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
			APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
			APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
			' Destruction-certificate lists, then the dispatch load, order and order
			' stock-location lists, are emptied in turn; none of these statements depends on the
			' result of another.
			APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
			APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
			APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
			APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
			APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
			APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
			APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
			' Every Movement list, the report and web forms included, is emptied here, followed by
			' the pick-list and RepatAssetAction lists.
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
			APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
			APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
			APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
			APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
			' SalesOrder lists come first, then the SalesOrderLine lists, which make up the
			' largest block in the method. A failure part-way through this block leaves every
			' later SalesOrderLine, ServiceContract, StockLocation and Stocktake list as it was.
			APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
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
			' The report-list variants of SalesOrderLine are interleaved with the plain lists by
			' name rather than grouped together, so a new report list belongs at its alphabetical
			' place.
			APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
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
			' Service-contract related SalesOrderLine lists sit here and again further down; all
			' of them are emptied in the same call, whatever their position.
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
			' The last SalesOrderLine lists are followed by SalesOrderLineFile, the transfer-line
			' list and the ServiceContract lists.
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
			APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
			' The SIMIMEI recovery list and the StockLocation lists are emptied next. These cover
			' pallets, layers, cages, handling units and the suggestion and validation lists.
			APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
			APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
			APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
			APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
			APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
			APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
			APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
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
			' The Stocktake lists are emptied near the end, so they are among the last to change.
			APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
			APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
			APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
			APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
			APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
			APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
			APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
			' The final statement empties the undo import list. When this line has run, every list
			' named in the method has been cleared, and control returns to the caller.
			APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

		End Sub

#End Region

	End Class
End Namespace
