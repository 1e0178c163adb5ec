Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DispatchPallet
''' <summary>
''' This class holds one shared method and no state, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry


    ''' <summary> Clear related Cache items which may become invalid/stale if underlying data changes </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Each Clear empties that whole list, not just the entries that touch the saved pallet.
        ' Queries unrelated to this pallet therefore also go back to the data source on their next
        ' read. There is no Try block here: if one Clear throws, every list below it keeps its
        ' entries and can go on serving results from before the save.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear
        ' Asset_DispatchOrderProcessing is cleared right after the plain Asset cache. A lookup
        ' made through this list rather than through Asset would otherwise go on seeing the pallet
        ' as it was before the save, even though the Asset list above had already been emptied.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
        ' The asset view of dispatch pallets has its own cache, separate from the stock location
        ' one further down, so both must be cleared.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
        ' Nothing in this method holds a lock across the calls, so the lists are emptied one after
        ' another. A read on another thread that falls between two of these calls can find some
        ' lists already empty and others still filled.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear
        ' The method takes no pallet or record id. The same set of lists is therefore emptied
        ' whatever was saved, and a caller has no way to narrow the set or skip some of it.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
        ' Asset_Query, Asset_Search and Asset_SimpleSearch each get their own line. A query, a
        ' full search and a simple search run after the save all start from the data source,
        ' instead of one of them still answering from a list filled before it.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
        ' The run ignores letter case. Read without case, Asset_StockTakeSearch and
        ' Asset_StocktakeSimpleSearch first differ at "e" against "i", so the search line comes
        ' first and the capital T plays no part in the order.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear
        ' Every AssetCheckIn line comes after every Asset_ line because the ordering puts an
        ' underscore ahead of any letter. For example, "Asset_WebList" sorts before
        ' "AssetCheckIn_ByUniqueIdentifier" because "_" is placed before "C".
        GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear
        ' The ForeignAssetDecisionInProgress and RepatAssetDecisionInProgress names appear under
        ' AssetModel, AssetType, ConsignmentClient and SalesOrderLine. Each one is cleared at its
        ' own place in the alphabetical run, so no single line covers the rest.
        GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
        ' The export, full, search and summary lists for AssetPreCheckInItem are each named on
        ' their own line. This method clears only what it names, so leaving one out would keep
        ' that list's entries across a pallet save.
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
        ' AssetStorage_Summary_ReportList sits before AssetStorage_SummaryList because the
        ' underscore after "Summary" sorts ahead of the letter "L". A line added between them has
        ' to follow the same rule for the run to stay in order.
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
        ' The stock analysis list is emptied along with the lists around it. An analysis read
        ' after the save is then built from current data instead of reusing one built earlier.
        GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
        ' The invoice line caches, pallet storage lines among them, are cleared as well. That way
        ' invoice lists and exports built after the save read the pallet's current data.
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear
        ' ClientInvoiceLine_ReportList and ClientInvoiceLine_ExportList are cleared on separate
        ' lines. If either line were dropped, that output could lag behind the save while the
        ' other one is current.
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear
        ' The conveyor configuration caches are cleared here as well, together with the
        ' ConveyorOutput lists below.
        GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear
        ' Conveyor output is listed under a stock location id and under a stock location name.
        ' Both lists are cleared, so a lookup by either key after the save gets fresh data, rather
        ' than one key answering from before the save while the other is current.
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
        ' The three destruction certificate lists (asset list, list and web list) are cleared
        ' together. No view of a certificate can then still hold entries from before the save
        ' while the others are refilled.
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
        ' Dispatch load, dispatch order and pick list caches follow. After a save, the first read
        ' of each of these lists pays the full query cost again.
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear
        ' The list and simple list of dispatch loads are cleared together with the single
        ' DispatchLoad list above. A load read on its own and the same load read inside a list
        ' then agree after the save.
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
        ' DispatchOrder_StockCageValidate is emptied like the rest. A validation run after the
        ' save is then worked out from current data instead of returning a result stored before
        ' the save changed what it checks.
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
        ' Movement_CheckInMovedFromConveyorList and its WebList partner each have their own line,
        ' as do the DispatchOrderProcessed pair after them. Naming only one of a pair would leave
        ' the other list filled.
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
        ' The movement lists for dispatch pallets and processed dispatch orders are dropped along
        ' with the other movement lists. A read after the save then lists movements from fresh
        ' data.
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
        ' PickList, PickList_List and PickListItem show how the run orders names: the shorter name
        ' comes first, then the name continued by an underscore, then the name continued by a
        ' letter.
        GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear
        ' RepatAssetAction_ValidImport here and UndoRepatAssetAction_ValidImport near the end of
        ' the run are both emptied. An import check made after the save then does not reuse an
        ' answer from before it.
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
        ' The sales order and sales order line lists below, report lists included, are all
        ' cleared. The lines stay in alphabetical order, which makes a missing or repeated name
        ' easier to spot. A repeated line would only clear an already emptied list again.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
        ' The ByAssetID, ByDispatchLoadID and ByDispatchOrderID lists reach sales order lines
        ' through different keys. Clearing all three stops the same line from showing new data
        ' through one key and old data through another.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
        ' CheckedInList, CheckedInWebList and then CheckInChangeList follow the case-free order.
        ' "CheckedIn" and "CheckInC" first differ at "e" against "i", so both CheckedIn lines come
        ' first.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
        ' The four Failed warranty report lists are cleared one by one. After the save, each
        ' report is read again from the data source only when it is next asked for.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
        ' IsCheckedInServiceContractReq and its Summary list are a detail and summary pair.
        ' Clearing both keeps a summary read after the save from disagreeing with the detail it
        ' sums up.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
        ' The operative subtotal and total lists are cleared next to each other. A total read
        ' after the save is then never set beside subtotals kept from before it, and the reverse
        ' also cannot happen.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
        ' RepatList follows the RepatAsset lines because "L" comes after "A".
        ' Repatriated_ReportList and RepatriationTransferList then follow it because "r" comes
        ' after "l". RepatSummaryList comes last of these because "s" follows "r".
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
        ' SalesOrderLineFile comes after every SalesOrderLine_ line because the underscore sorts
        ' ahead of letters. SalesOrderTransferLine_List follows it, since "T" comes after "L".
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
        ' SIMIMEI_RecoveryList sorts after the ServiceContract lines: with case ignored, "si"
        ' follows "se", even though the name is in capitals.
        GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
        ' Labels for delivery pallets, dispatch pallets, handling units and stock cages are each
        ' cleared on their own line. Label data read after the save then matches the pallet and
        ' list data cleared around it.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
        ' DispatchLayerList and DispatchLayerSimpleList are both named. Leaving out either one
        ' would let that view of the layers keep entries from before the save.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
        ' This is the cache for the record type being saved. Without it, a read straight after the
        ' save could return the copy held from before the save.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
        ' The complete-or-closed list is cleared so that a save which changes a pallet's state is
        ' seen by the next read of this list.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
        ' StockCageCount is cleared next to StockCageList. A count and the list it counts then
        ' cannot disagree after the save because only one of them was emptied.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear
        ' Cached suggestions were worked out from the pallet's previous state. Clearing them makes
        ' the next request work from the saved state instead.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
        ' Every StockLocationMovement line follows every StockLocation_ line, again because the
        ' underscore sorts ahead of letters. This block covers handling units, items, pick lists,
        ' reports and stocktakes.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
        ' The stocktake lists, including the stocktake view of dispatch pallets and the asset and
        ' item counts, are cleared. A count that reads them after the save then sees the pallet as
        ' saved.
        GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear
        ' StockTake, Stocktake_List, StockTake_Simple and Stocktake_SimpleList mix a capital and a
        ' small T, yet they sort as one family because case is ignored. A new line belongs
        ' wherever that case-free rule places it.
        GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
        ' The stocktake view of dispatch pallets is kept separate from
        ' StockLocation_DispatchPalletList, so each of the two caches needs its own Clear.
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear
        ' The stocktake asset count and item count lists are kept apart from the StocktakeAsset
        ' and StocktakeItem lists cleared above. Each therefore needs its own line here.
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear
        ' This is the last line of the alphabetical run. Any cache added later should go into the
        ' run above by the same case-free rule, not after this line.
        GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear
        ' Config is cleared last, outside the alphabetical run above it. Its position only matters
        ' when an earlier Clear throws, because then Config is left as it was.
        GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear

    End Sub

End Class
End Namespace
