' Calls Clear on the shared CacheItemList of a fixed set of data-layer classes, so that after it
' runs each listed class holds an empty cache list. One shared method, ExpireProcessRelatedCache,
' does all the work in a straight line. It takes no arguments, returns nothing and keeps no state
' of its own. The lists are reached through the class names, so a call here affects those shared
' lists for every user of the classes at once, and callers need no setup beforehand.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Asset_FindAndReplace
''' <summary>
''' The class has no fields and nothing to construct; it only groups the expiry routine, which is
''' called through the class name.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Calls Clear on 132 lists in the order written, with no error handling around any of the calls.
  ''' If one Clear raises an exception, the method stops there and every list after it keeps its
  ''' entries, while the lists before it are already empty. Calling the method again runs through
  ''' the whole list from the top. A data-layer class that is not named here keeps its cached items
  ''' after the call, so adding one to the set means adding a Clear line for it.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    ' The Asset group comes first, starting with the base Asset class and then its
    ' underscore-named variants. No line uses a result from another, so the written order matters
    ' only for how far the method gets if a call fails partway.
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
    APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
    APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
    APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
    APSV.DataLayer.Asset_Web.CacheItemList.Clear()
    APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
    ' The AssetEvent, AssetInstance, AssetModel, AssetPreCheckInItem, AssetServiceItem,
    ' AssetStatus, AssetStorage and AssetType classes each get their own line. They are cleared
    ' separately here rather than through the Asset entries above.
    APSV.DataLayer.AssetEvent.CacheItemList.Clear()
    APSV.DataLayer.AssetInstance.CacheItemList.Clear()
    APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
    APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
    APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
    APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
    APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
    APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
    APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
    APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
    ' The seven client invoice line classes are cleared in the same pass, so calling this method
    ' empties cached invoice-line lists as well as asset lists.
    APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
    ' DestructionCertificate_AssetList is the only destruction-certificate class named here. Any
    ' other class with that prefix is left untouched.
    APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
    ' The eight Movement classes follow, ending with Movement_StocktakeList.
    APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
    APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
    APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
    APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
    APSV.DataLayer.Movement_List.CacheItemList.Clear()
    APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
    APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
    APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
    ' The six SalesOrder classes come next. They are separate from the SalesOrderLine group below,
    ' and each one is cleared on its own line.
    APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    ' The SalesOrderLine variants form the largest group, with 70 consecutive entries running from
    ' here through SalesOrderLine_WebAuditTrail. A failure anywhere in this block leaves the rest
    ' of the block and every group after it uncleared.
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
    ' The checked-in service contract list and its summary counterpart are separate classes, so
    ' each has its own Clear call.
    APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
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
    APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
    ' The Repat entries are spread over several neighbouring lines, and each variant is cleared
    ' individually.
    APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    ' SalesOrderTransferLine_List is a different class from the SalesOrderLine entries above, so
    ' it needs its own line.
    APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
    ' The three StockLocation suggestion classes are cleared together. Any other StockLocation
    ' class is not touched by this method.
    APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
    APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
    APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
    ' The stocktake group closes the list with four entries.
    APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
    APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
    APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
    ' This is the final call. If the method returns without an exception, Clear has been called on
    ' all 132 lists.
    APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
  End Sub
End Class
End Namespace
