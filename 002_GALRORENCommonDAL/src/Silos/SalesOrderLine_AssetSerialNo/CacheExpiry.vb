Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers



Namespace Silos.SalesOrderLine_AssetSerialNo
''' <summary>
''' Has no fields or instance members and keeps no state of its own between calls; callers use the
''' Shared method directly without creating an instance.
''' </summary>
Public Class CacheExpiry

#Region " Public Shared Methods "

  ''' <summary>
  ''' Takes no arguments and returns nothing; its only effect comes from the Clear calls below, made
  ''' one after another on the calling thread. The code makes no check of whether any data actually
  ''' changed, so deciding when to call it is left to the caller. Calling it twice in a row simply
  ''' repeats the same sequence. Nothing here takes a lock, so any coordination with code reading
  ''' these lists at the same moment rests with the lists and with Clear, not with this method.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    'These are cached items which may need to be expired (Cleared) during processing to ensure that live data is still fresh
    Helpers.Extensions.Clear(APSV.DataLayer.Asset.CacheItemList)
    ' Each variant gets its own line. The method reaches only the types it names, so a cached type
    ' left out of this sequence keeps whatever its CacheItemList held when the method returns.
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_AssetSerialNoSearch.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_DispatchPalletList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_Editor.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_Export.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_OverviewList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_Query.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_Search.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_SimpleSearch.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_StockCageList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_StockTakeSearch.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_Web.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Asset_WebList.CacheItemList)
    ' The check-in lists follow the asset lists. Like every line here the call is unconditional,
    ' so they are passed to Clear even when the caller's processing had nothing to do with
    ' check-in.
    Helpers.Extensions.Clear(APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetCheckIn_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetEvent.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetInstance.CacheItemList)
    ' The ForeignAssetDecisionInProgress and RepatAssetDecisionInProgress names recur under
    ' several base types: AssetModel here, and AssetType, ConsignmentClient and SalesOrderLine
    ' further down. Each base type has its own line, so a new base type with one of these lists
    ' needs a line of its own too.
    Helpers.Extensions.Clear(APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList)
    ' The four pre-check-in item lists, export, full, search and summary, are cleared as separate
    ' entries even though they share a base name.
    Helpers.Extensions.Clear(APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList)
    ' The service file and service item caches sit between the pre-check-in lists and the status
    ' and storage lists, following the alphabetical order.
    Helpers.Extensions.Clear(APSV.DataLayer.AssetServiceFile.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetServiceItem.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetServiceItem_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetStatus_CurrentList.CacheItemList)
    ' Storage list, report list, summary report list and summary list each get a line, so every
    ' storage view named here is handed to Clear on each call.
    Helpers.Extensions.Clear(APSV.DataLayer.AssetStorage_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetStorage_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetStorage_SummaryList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList)
    ' Invoice line caches are cleared in the same pass as the asset and order caches. This method
    ' offers no way to clear only one group, so the cost of a call is always that of the full
    ' sequence.
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceLine.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ClientSIMIMEI.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList)
    ' The destruction certificate asset list, general list and web list are each named on their
    ' own line.
    Helpers.Extensions.Clear(APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DestructionCertificate_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DestructionCertificate_WebList.CacheItemList)
    ' Dispatch loads, then dispatch orders, then dispatch order stock locations. No line reads a
    ' result from another, so the position of these calls only follows the alphabetical rule and
    ' carries no dependency.
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchLoad.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchLoad_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList)
    ' Movement lists come next, including the web and report variants, each listed by its exact
    ' type name.
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_AssetList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_DispatchPalletList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_StockCageAssetList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_StocktakeList.CacheItemList)
    ' The pick list item cache keyed by dispatch order stock location stands alone under its base
    ' name.
    Helpers.Extensions.Clear(APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList)
    ' The repat asset action caches, including the valid import list, come here. The undo import
    ' counterpart sorts under U and is the last line of the method.
    Helpers.Extensions.Clear(APSV.DataLayer.RepatAssetAction.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.RepatAssetAction_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList)
    ' Sales order caches, including the add, report, load list and search views, come before the
    ' much longer SalesOrderLine block that starts a few lines below.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrder.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrder_Add.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrder_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrder_Report.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrder_Search.CacheItemList)
    ' The SalesOrderLine block is the longest run in the method. Report lists, web lists, summary
    ' lists and editors built on sales order lines are separate entries, so each new view of this
    ' kind needs its own line here before it is passed to Clear on the next call.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList)
    ' Four warranty report lists, InWarranty, NonWarranty, OutWarranty and UnknownWarranty, are
    ' each cleared. A further warranty state with its own report list would need a line of its
    ' own.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList)
    ' The foreign asset lists here cover action text, confirmed, in progress, review, dispatch or
    ' destruction, and pending, with separate summary lists where they exist.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList)
    ' Operative destruction, processing and the subtotal and total summary lists each sit on their
    ' own line.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList)
    ' The repat lists run from the all-owner email list through the summary list. The alphabetical
    ' order ignores case, which places RepatList before Repatriated_ReportList and
    ' RepatriationTransferList before RepatSummaryList.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_Validate.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList)
    ' The sales order line file and sales order transfer line list close the sales order group
    ' before the service contract caches.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLineFile.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList)
    ' Service contract caches, including the lookup by sales order, are cleared here, apart from
    ' the sales order line service contract lists above.
    Helpers.Extensions.Clear(APSV.DataLayer.ServiceContract.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ServiceContract_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.ServiceContract_SimpleList.CacheItemList)
    ' The SIM and IMEI recovery list sorts under S, away from ClientSIMIMEI further up, so the two
    ' caches appear far apart in the sequence.
    Helpers.Extensions.Clear(APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList)
    ' Stock location caches cover delivery and dispatch pallets, handling units, item lists, stock
    ' cages and layers, summaries, validation and the three Suggested lookups. Each one is a
    ' separate entry.
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_ItemList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_ItemReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockCage.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockCageList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockLayerList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_Summary.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_Validate.CacheItemList)
    ' Stocktake asset and stocktake stock location caches, including the asset count and the
    ' per-pallet and per-cage lists, come last before the undo line.
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeAsset.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeAsset_FullList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeAssetAudit.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeStockLocation.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList)
    ' Last entry. Once it returns, the whole sequence has run and control goes back to the caller
    ' with nothing returned. A new type that sorts after this name should be added below it.
    Helpers.Extensions.Clear(APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList)
  End Sub

#End Region

End Class
End Namespace
