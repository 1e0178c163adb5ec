' Empties the cached item lists held by a long run of DataLayer types in one call. One Shared
' method does all the work: it takes no input, returns nothing and checks no condition, so each
' call clears every listed cache in the same fixed order. The clears are grouped under comments
' named after the entity each type name starts with. The class keeps no state of its own and
' nothing has to be called before it, so callers alone decide when the clearing happens. Each
' clear is a separate statement, so an exception thrown by one means the clears after it do not
' run on that call.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.SalesOrderLine_ClearConveyor
''' <summary>
''' The class has no fields or constructors and exposes a single Shared method, so callers reach it
''' as CacheExpiry.ExpireProcessRelatedCache without creating an instance.
''' </summary>
Public Class CacheExpiry

#Region "Methods"

    ''' <summary>
    ''' Clears 189 cache lists in one pass, from DataLayer.Asset through
    ''' UndoRepatAssetAction_ValidImport. Nothing is read, compared or returned, so a second call
    ''' straight after the first repeats the same clears. Any DataLayer type not named in this
    ''' method keeps its cache entries through the call, so a new type that needs clearing with this
    ''' set needs its own Clear line here.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        'Asset
        DataLayer.Asset.CacheItemList.Clear()
        ' The Asset group has 16 lists. The base DataLayer.Asset list above is cleared by its own
        ' statement, and each suffixed variant such as _List, _Search or _Web gets its own
        ' statement too, instead of relying on the base Asset entry.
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

        'AssetCheckIn
        DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        ' AssetCheckIn has two entries, the by-unique-identifier lookup and the list, and both are
        ' cleared together.
        DataLayer.AssetCheckIn_List.CacheItemList.Clear()

        'AssetEvent
        DataLayer.AssetEvent.CacheItemList.Clear()

        'AssetModel
        DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        ' The ForeignAssetDecisionInProgress and RepatAssetDecisionInProgress pair for AssetModel
        ' appears again under AssetType. Only the Repat variant is repeated under
        ' ConsignmentClient.
        DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()

        'AssetPreCheckInItem
        DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        ' The order inside a group makes no difference to the end state. No statement in this
        ' method reads a list that another statement cleared, so the lines can be reordered or
        ' regrouped without changing the result.
        DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()

        'AssetServiceFile
        DataLayer.AssetServiceFile.CacheItemList.Clear()

        'AssetServiceItem
        DataLayer.AssetServiceItem.CacheItemList.Clear()
        DataLayer.AssetServiceItem_List.CacheItemList.Clear()

        'AssetStatus
        DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()

        'AssetStorage
        DataLayer.AssetStorage_List.CacheItemList.Clear()
        ' AssetStorage_Summary_ReportList and AssetStorage_SummaryList are different names, so
        ' each needs its own line. Dropping either one would leave that list's entries in place.
        DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

        'AssetType
        DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        ' The AssetType pair matches the AssetModel pair above, so after this line both types have
        ' had their Foreign and Repat decision-in-progress lists cleared.
        DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()

        'ClientInvoiceLine
        DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        ' ClientInvoiceLine contributes four lists: the base list and its asset-activity, export
        ' and report variants.
        DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

        'ClientSIMIMEI
        DataLayer.ClientSIMIMEI.CacheItemList.Clear()

        'ConsignmentClient
        DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()

        'DestructionCertificate
        DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        ' DestructionCertificate clears its asset list, its plain list and its web list. Three
        ' statements cover the three forms.
        DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()

        'DispatchLoad
        DataLayer.DispatchLoad.CacheItemList.Clear()
        DataLayer.DispatchLoad_List.CacheItemList.Clear()
        DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()

        'DispatchOrder
        DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        ' The DispatchOrder group clears three lists, and the DispatchOrderStockLocation group
        ' after it clears four, so seven dispatch-order lists are emptied back to back.
        DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()

        'DispatchOrderStockLocation
        DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()

        'Movement
        DataLayer.Movement_AssetList.CacheItemList.Clear()
        ' Movement has ten lists. Two web variants sit beside non-web counterparts,
        ' CheckInMovedFromConveyorList with its WebList and DispatchOrderProcessedList with its
        ' WebList, and both halves of each pair are cleared.
        DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Movement_List.CacheItemList.Clear()
        DataLayer.Movement_ReportList.CacheItemList.Clear()
        DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        DataLayer.Movement_StocktakeList.CacheItemList.Clear()

        'PickListItem
        DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()

        'RepatAssetAction
        DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()

        'SalesOrder
        DataLayer.SalesOrder.CacheItemList.Clear()
        ' The SalesOrder group has six lists, counting the base DataLayer.SalesOrder list cleared
        ' just above and the SalesOrder_Add entry here.
        DataLayer.SalesOrder_Add.CacheItemList.Clear()
        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        DataLayer.SalesOrder_Search.CacheItemList.Clear()

        'SalesOrderLine
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        ' SalesOrderLine is the largest group, with 75 lists from the base SalesOrderLine through
        ' SalesOrderLine_WebAuditTrail. That is about two fifths of all the clears in the method.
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
        ' The ForeignAsset entries run for eight lines here. The matching Repat entries come
        ' further down, so removing one family does not touch the other.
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
        ' The Repat lines, from RepatAllOwnerEmailList through RepatSummaryList, are interleaved
        ' alphabetically with Repatriated_ReportList and RepatriationTransferList. All ten are
        ' cleared regardless of where they fall.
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

        'SalesOrderLineFile
        DataLayer.SalesOrderLineFile.CacheItemList.Clear()

        'SalesOrderTransferLine
        DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

        'ServiceContract
        DataLayer.ServiceContract.CacheItemList.Clear()
        ' ServiceContract clears four lists: the base list above, plus the by-sales-order, full
        ' and simple lists.
        DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        DataLayer.ServiceContract_List.CacheItemList.Clear()
        DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()

        'SIMIMEI
        DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()

        'StockLocation
        DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        ' StockLocation is the second largest group, with 23 lists covering delivery pallets,
        ' dispatch layers and pallets, handling units, stock cages, stock layers, suggestions,
        ' summary and validation.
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
        ' The stock cage entries take up seven of the StockLocation lines: StockCage,
        ' ByHandlingUnitList, List, MixedAssetList, SimpleList, SuggestedStockCageByAssetID and
        ' SuggestedStockCageCheckIn. Each one is cleared separately.
        DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        DataLayer.StockLocation_Summary.CacheItemList.Clear()
        DataLayer.StockLocation_Validate.CacheItemList.Clear()

        'StockTake
        DataLayer.StockTake.CacheItemList.Clear()
        ' Visual Basic resolves names without regard to case, so the mixed StockTake and Stocktake
        ' spellings across these four lines do not change which types are reached. The four names
        ' still differ after their underscore, so they are four distinct entries.
        DataLayer.Stocktake_List.CacheItemList.Clear()
        DataLayer.StockTake_Simple.CacheItemList.Clear()
        DataLayer.Stocktake_SimpleList.CacheItemList.Clear()

        'StocktakeAsset
        DataLayer.StocktakeAsset.CacheItemList.Clear()
        ' StocktakeAsset clears its base list and its full list. The audit list for the same
        ' entity follows under its own heading.
        DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()

        'StocktakeAssetAudit
        DataLayer.StocktakeAssetAudit.CacheItemList.Clear()

        'StocktakeStockLocation
        DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        ' StocktakeStockLocation closes the stocktake groups with four lists. Only
        ' UndoRepatAssetAction_ValidImport follows, which pairs with the
        ' RepatAssetAction_ValidImport list cleared earlier, so both import lists are empty once
        ' the method returns normally.
        DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

        'UndoRepatAssetAction
        DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

    End Sub
#End Region

End Class
End Namespace
