' Empties the cached item lists of a long, fixed set of data-layer classes in one shared call, so
' that when it returns, none of those lists holds any entries. The work is a straight run of 186
' Clear calls, with no parameters, no branching and no return value. Each list is reached through
' its class name rather than through an instance, so the lists are state shared by every caller of
' those classes. No call reads the result of another, so their order does not change what the
' method achieves.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ApproveAllForDestruction

  ''' <summary>
  ''' Holds no state of its own, and its one shared method acts only on the lists of the classes it
  ''' names, so callers use it without creating an instance.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Checks nothing about what changed and empties every listed list each time, whether or not it
    ''' held entries. A cached class that is not named here keeps its entries, so a new data-layer
    ''' list that this work should reset needs its own line. There is no error handling. If a Clear
    ''' call throws, the exception leaves the method, the lists before that call stay cleared, and
    ''' every list after it keeps its contents.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      ' Asset and its named variants are cleared as a block, each in its own call, so clearing one
      ' of them does not stand in for the others.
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
      ' The check-in lookup by unique identifier and the check-in list come next, followed by the
      ' asset event list.
      APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
      APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
      APSV.DataLayer.AssetEvent.CacheItemList.Clear()
      ' The model and type lists for foreign and repat decisions in progress are cleared here,
      ' while the SalesOrderLine and ConsignmentClient lists for the same decisions appear
      ' elsewhere in the run.
      APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
      APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
      APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
      APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
      APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
      APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
      ' The service file and service item lists, including the service item list variant, are
      ' cleared here, next to the current asset status list.
      APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
      APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
      APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
      APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
      ' Storage has five lists here, including two report lists and two summary lists, and all
      ' five are emptied.
      APSV.DataLayer.AssetStorage.CacheItemList.Clear()
      APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
      APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
      APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
      APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
      APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
      APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
      ' The client invoice line lists, including the asset activity, export and report variants,
      ' are emptied next.
      APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
      APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
      APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
      ' Three destruction certificate lists come in a row: the asset list, the plain list and the
      ' web list.
      APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
      APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
      APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
      ' Dispatch loads, dispatch orders and the stock locations attached to dispatch orders are
      ' cleared in one stretch of ten calls.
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
      ' Ten movement lists follow. They cover moves from the conveyor at check-in, processed
      ' dispatch orders, dispatch pallets, reports, stock cage assets and stocktakes.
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
      ' This repat action import check has an undo counterpart, which is cleared by the final call
      ' of the method.
      APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
      ' Six sales order lists are cleared before the sales order line block.
      APSV.DataLayer.SalesOrder.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
      ' Sales order lines make up the largest block, at 75 calls. In a block this size, a missing
      ' or duplicated entry is hardest to see when lists are added or removed.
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
      ' The destroyed, destruction approval, destruction approved and destruction lists sit
      ' together here, and the method clears them exactly like the rest of the block.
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
      ' The foreign asset lists run from action text through the confirmed, in-progress, review,
      ' dispatch-destruction and pending lists, each with its summary variant where one exists.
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
      ' The repat lists here include the owner email list and the transfer lists, while the model,
      ' type and consignment client repat lists were cleared earlier.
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
      ' The line file list and the transfer line list end the sales order part of the run.
      APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
      ' Four service contract lists are cleared together, including the lookup by sales order ID.
      APSV.DataLayer.ServiceContract.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
      APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
      ' SIMIMEI_RecoveryList is cleared on its own, between the service contract lists and the
      ' stock location lists.
      APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
      ' Stock location lists form the second largest block, at 23 calls. They cover delivery
      ' pallets, dispatch layers and pallets, handling units, items, stock cages and layers,
      ' suggestions, the summary and validation.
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
      ' The stocktake asset, audit and stock location lists come next, including the dispatch
      ' pallet, stock cage and asset count variants.
      APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
      APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
      APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
      APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
      APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
      APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
      APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
      ' This is the last call, so it runs only if every earlier Clear returned without throwing.
      ' Any list appended below it has the same dependence.
      APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
