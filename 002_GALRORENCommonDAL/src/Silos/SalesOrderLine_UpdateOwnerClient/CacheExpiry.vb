' Empties a fixed set of 185 shared caches, each reached as the CacheItemList of a member of
' DataLayer, through one shared method with no parameters and no return value. The method reads no
' state of its own and makes no decisions, so every call clears the same lists in the same order.
' The clears are plain statements run one after another, so the set is emptied one list at a time
' rather than in a single step. Because the caller gets nothing back, an exception is the only
' sign that a clear did not complete.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.SalesOrderLine_UpdateOwnerClient

''' <summary>
''' The class has no fields and no instance members, so it is used only by calling
''' ExpireProcessRelatedCache on the class name.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' No argument narrows the work, so every call clears all 185 lists whether or not the data
    ''' behind a given list has changed. There is no try block, so an exception from any Clear stops
    ''' the method at that point and passes to the caller. The lists further down are then left as
    ''' they were. For example, a failure while clearing SalesOrderLine would leave the 112 lists
    ''' after it still filled.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' The entries are sorted by owner name, and an underscore suffix sorts ahead of a longer
        ' base name, so Asset_Web comes before AssetCheckIn_List. Putting a new cache at its
        ' sorted place keeps duplicates and omissions easy to spot in this long run.
        DataLayer.Asset.CacheItemList.Clear()
        DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Asset_Editor.CacheItemList.Clear()
        DataLayer.Asset_Export.CacheItemList.Clear()
        DataLayer.Asset_List.CacheItemList.Clear()
        DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        DataLayer.Asset_OverviewList.CacheItemList.Clear()
        DataLayer.Asset_Query.CacheItemList.Clear()
        DataLayer.Asset_Search.CacheItemList.Clear()
        DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
        DataLayer.Asset_StockCageList.CacheItemList.Clear()
        DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        DataLayer.Asset_Web.CacheItemList.Clear()
        DataLayer.Asset_WebList.CacheItemList.Clear()
        ' From here on, the owners are Asset-prefixed names with no underscore straight after
        ' Asset. Clear empties each existing list in place rather than swapping in a new one, so
        ' any code already holding a reference to one of these lists sees it empty.
        DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        DataLayer.AssetEvent.CacheItemList.Clear()
        DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        DataLayer.AssetServiceFile.CacheItemList.Clear()
        DataLayer.AssetServiceItem.CacheItemList.Clear()
        DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        DataLayer.AssetStorage_List.CacheItemList.Clear()
        DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' ClientInvoiceLine and its three suffixed variants are cleared next to each other. A new
        ' ClientInvoiceLine_ cache that is not given its own line here would be left out of this
        ' expiry, because nothing clears caches by name pattern.
        DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        DataLayer.ClientSIMIMEI.CacheItemList.Clear()
        DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' The DestructionCertificate lists come before the DispatchLoad and DispatchOrder groups
        ' only because of name order. Their position matters only for how far the method gets if
        ' an earlier Clear throws.
        DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
        DataLayer.DispatchLoad.CacheItemList.Clear()
        DataLayer.DispatchLoad_List.CacheItemList.Clear()
        DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        ' The ten Movement_ lists are cleared back to back. As with every group here, an exception
        ' in one of them leaves that list and all later lists uncleared, while the lists above it
        ' have already been emptied.
        DataLayer.Movement_AssetList.CacheItemList.Clear()
        DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Movement_List.CacheItemList.Clear()
        DataLayer.Movement_ReportList.CacheItemList.Clear()
        DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
        ' SalesOrder and its five underscore variants are cleared just before the SalesOrderLine
        ' run. Name order places them first, so these six are emptied even if a clear in the
        ' larger block below fails.
        DataLayer.SalesOrder.CacheItemList.Clear()
        DataLayer.SalesOrder_Add.CacheItemList.Clear()
        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' The SalesOrderLine run starts here and is the longest in the method, with 75 entries up
        ' to SalesOrderLine_WebAuditTrail. A failure anywhere in it also skips every StockLocation
        ' and Stocktake list further down.
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
        DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        ' Name order puts SalesOrderLine_List between the LastCheckedIn and MissingFileRefID
        ' entries rather than at the head of its group. A search for a specific owner is more
        ' reliable than judging position by meaning.
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' SalesOrderLineFile comes after SalesOrderLine_WebAuditTrail because the underscore sorts
        ' first. That is why it sits apart from the SalesOrderLine entry that shares its base
        ' name.
        DataLayer.SalesOrderLineFile.CacheItemList.Clear()
        DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' The four ServiceContract lists are cleared together. This includes the BySalesOrderID
        ' variant, so it is emptied on the same call as the SalesOrder lists above.
        DataLayer.ServiceContract.CacheItemList.Clear()
        DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        DataLayer.ServiceContract_List.CacheItemList.Clear()
        DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
        ' The 23 StockLocation_ lists follow one another in name order. Their suffixes, such as
        ' DispatchPallet, StockCage and StockLayer, interleave alphabetically instead of being
        ' grouped by those words.
        DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        DataLayer.StockLocation_Summary.CacheItemList.Clear()
        DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' The seven Stocktake entries close out the name-ordered sequence before the final Undo
        ' entry. They are among the last to be cleared, so they are the most likely to be left
        ' untouched if anything above throws.
        DataLayer.StocktakeAsset.CacheItemList.Clear()
        DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        ' This is the last clear. Once it returns, each of the 185 lists has been cleared once,
        ' and the method ends without any return value.
        DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

    End Sub

End Class

End Namespace
