' Calls Clear on the CacheItemList of every data-layer class named below, in one pass, so none of
' those lists keeps entries from before the call. The single shared method takes no arguments and
' keeps no state of its own. It reaches each class through the APSVDataLayer alias, and no call
' uses another's result, so the order is only for readability. It covers assets, check-in,
' dispatch, movements, sales orders and their lines, service contracts, stock locations and
' stocktakes, whatever record actually changed, so callers have no narrower option.
Imports GALROREN.Common.DAL.Helpers
Imports APSVDataLayer = GALROREN.Common.Helpers.APSV.DataLayer

Namespace Silos.SalesOrderLine_UndoRepatAssetDecision
''' <summary>
''' Holds no fields or instance members, only the shared method below, so there is nothing to
''' construct or initialise before calling it.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Being Shared and parameterless, it is called on the class itself. There is no Try block, so if
  ''' any Clear throws, the sub stops at that line. Lists above it are already emptied, lists below
  ''' it keep their contents, and the exception goes to the caller.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    ' Entries run in alphabetical order by class name, ignoring case and putting an underscore
    ' before letters. A new class should go in its sorted place so gaps and duplicates stay easy
    ' to spot. A duplicate would only clear the same list twice, and nothing here prevents that.
    APSVDataLayer.Asset.CacheItemList.Clear
    APSVDataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
    APSVDataLayer.Asset_DispatchPalletList.CacheItemList.Clear
    APSVDataLayer.Asset_Editor.CacheItemList.Clear
    APSVDataLayer.Asset_Export.CacheItemList.Clear
    APSVDataLayer.Asset_List.CacheItemList.Clear
    APSVDataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
    APSVDataLayer.Asset_OverviewList.CacheItemList.Clear
    APSVDataLayer.Asset_Query.CacheItemList.Clear
    APSVDataLayer.Asset_Search.CacheItemList.Clear
    APSVDataLayer.Asset_SimpleSearch.CacheItemList.Clear
    APSVDataLayer.Asset_StockCageList.CacheItemList.Clear
    APSVDataLayer.Asset_StockTakeSearch.CacheItemList.Clear
    APSVDataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
    APSVDataLayer.Asset_Web.CacheItemList.Clear
    APSVDataLayer.Asset_WebList.CacheItemList.Clear
    ' The AssetCheckIn and AssetEvent names follow all sixteen Asset_ names because the underscore
    ' sorts before letters, not because of any ordering requirement.
    APSVDataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
    APSVDataLayer.AssetCheckIn_List.CacheItemList.Clear
    APSVDataLayer.AssetEvent.CacheItemList.Clear
    ' Decision-in-progress lists are cleared for both the Foreign and the Repat variants, not only
    ' the Repat ones the namespace refers to. The AssetType and SalesOrderLine entries further
    ' down keep the same pairing.
    APSVDataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
    APSVDataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
    ' All four pre-check-in item views (export, full, search and summary) are cleared together, so
    ' none of them is left with entries the others no longer have.
    APSVDataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
    APSVDataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
    APSVDataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
    APSVDataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
    APSVDataLayer.AssetServiceFile.CacheItemList.Clear
    APSVDataLayer.AssetServiceItem.CacheItemList.Clear
    APSVDataLayer.AssetServiceItem_List.CacheItemList.Clear
    APSVDataLayer.AssetStatus_CurrentList.CacheItemList.Clear
    APSVDataLayer.AssetStorage_List.CacheItemList.Clear
    APSVDataLayer.AssetStorage_ReportList.CacheItemList.Clear
    APSVDataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
    APSVDataLayer.AssetStorage_SummaryList.CacheItemList.Clear
    ' Same Foreign and Repat pair as the AssetModel entries above, this time for asset types.
    APSVDataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
    APSVDataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
    ' Invoice-line lists, including the asset-activity one, are emptied in the same pass. Taking
    ' them out of this method would leave them holding pre-call entries while the sales-order-line
    ' lists below start empty.
    APSVDataLayer.ClientInvoiceLine.CacheItemList.Clear
    APSVDataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
    APSVDataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
    APSVDataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
    APSVDataLayer.ClientSIMIMEI.CacheItemList.Clear
    ' ConsignmentClient has only the Repat variant in this method, with no Foreign counterpart.
    APSVDataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
    APSVDataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
    APSVDataLayer.DestructionCertificate_List.CacheItemList.Clear
    APSVDataLayer.DestructionCertificate_WebList.CacheItemList.Clear
    ' Dispatch loads and the dispatch orders looked up by load are cleared side by side. A stale
    ' load list beside an emptied order list, or the reverse, is avoided only by keeping both
    ' here.
    APSVDataLayer.DispatchLoad.CacheItemList.Clear
    APSVDataLayer.DispatchLoad_List.CacheItemList.Clear
    APSVDataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
    APSVDataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
    APSVDataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
    APSVDataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
    ' Four stock-location views tied to dispatch orders, covering layers, full and plain
    ' stock-cage lists and the general list.
    APSVDataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
    APSVDataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
    APSVDataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
    APSVDataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
    ' Ten Movement lists, web variants included, are cleared, so the web and non-web forms of the
    ' same list start empty together.
    APSVDataLayer.Movement_AssetList.CacheItemList.Clear
    APSVDataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
    APSVDataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
    APSVDataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
    APSVDataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
    APSVDataLayer.Movement_DispatchPalletList.CacheItemList.Clear
    APSVDataLayer.Movement_List.CacheItemList.Clear
    APSVDataLayer.Movement_ReportList.CacheItemList.Clear
    APSVDataLayer.Movement_StockCageAssetList.CacheItemList.Clear
    APSVDataLayer.Movement_StocktakeList.CacheItemList.Clear
    APSVDataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
    ' The repat import-validation list is cleared here, and its undo counterpart is the final call
    ' in the method.
    APSVDataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
    ' Six SalesOrder lists, covering the base entry, add, list, report, load list and search,
    ' precede the sales order line block.
    APSVDataLayer.SalesOrder.CacheItemList.Clear
    APSVDataLayer.SalesOrder_Add.CacheItemList.Clear
    APSVDataLayer.SalesOrder_List.CacheItemList.Clear
    APSVDataLayer.SalesOrder_Report.CacheItemList.Clear
    APSVDataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
    APSVDataLayer.SalesOrder_Search.CacheItemList.Clear
    ' The largest block, seventy-five SalesOrderLine lists through to the web audit trail. A cache
    ' for a new sales order line view must be added here, or it will not be emptied with the rest.
    APSVDataLayer.SalesOrderLine.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
    ' All four failed-warranty reports (in, non, out and unknown) are cleared together, so no
    ' warranty category is skipped.
    APSVDataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
    ' Eight Foreign asset lists sit here, and their Repat counterparts appear further down in this
    ' block, so both sides of each pair are emptied in the same call.
    APSVDataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_List.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
    ' These Repat decision lists mirror the Foreign in-progress and review lists above.
    APSVDataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
    ' The undo-dispatch-approval list is cleared alongside the dispatch-approval list higher up in
    ' this block.
    APSVDataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_Validate.CacheItemList.Clear
    APSVDataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
    ' SalesOrderLineFile sorts after every SalesOrderLine_ name because its next character is a
    ' letter, not an underscore.
    APSVDataLayer.SalesOrderLineFile.CacheItemList.Clear
    APSVDataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
    ' Four service-contract lists, including the lookup by sales order, are emptied. The
    ' sales-order-line service-contract lists above are cleared in the same pass.
    APSVDataLayer.ServiceContract.CacheItemList.Clear
    APSVDataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
    APSVDataLayer.ServiceContract_List.CacheItemList.Clear
    APSVDataLayer.ServiceContract_SimpleList.CacheItemList.Clear
    ' SIMIMEI_RecoveryList follows ServiceContract only by sort order. ClientSIMIMEI is cleared
    ' much earlier, under its own name.
    APSVDataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
    ' Twenty-three StockLocation lists span delivery pallets, dispatch layers and pallets,
    ' handling units, items, stock cages, stock layers, suggestions, the summary and validation.
    APSVDataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
    APSVDataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
    APSVDataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
    APSVDataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
    APSVDataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
    APSVDataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
    APSVDataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
    APSVDataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
    APSVDataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
    APSVDataLayer.StockLocation_ItemList.CacheItemList.Clear
    APSVDataLayer.StockLocation_ItemReportList.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockCage.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockCageList.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockLayerList.CacheItemList.Clear
    APSVDataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
    APSVDataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
    APSVDataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
    APSVDataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
    APSVDataLayer.StockLocation_Summary.CacheItemList.Clear
    APSVDataLayer.StockLocation_Validate.CacheItemList.Clear
    ' Seven Stocktake lists cover assets, their audit and the stock locations counted.
    APSVDataLayer.StocktakeAsset.CacheItemList.Clear
    APSVDataLayer.StocktakeAsset_FullList.CacheItemList.Clear
    APSVDataLayer.StocktakeAssetAudit.CacheItemList.Clear
    APSVDataLayer.StocktakeStockLocation.CacheItemList.Clear
    APSVDataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
    APSVDataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
    APSVDataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
    ' This is the last call only because of sort order. If any earlier Clear throws, this list is
    ' never cleared.
    APSVDataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear
  End Sub
End Class
End Namespace
