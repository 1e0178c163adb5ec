' Empties a large, fixed set of data-layer caches in a single call by calling Clear on the shared
' CacheItemList of each listed APSV.DataLayer type, one after another. The one Shared method takes
' no input and keeps no state of its own. All the state it touches lives in those shared lists.
' Nothing is cleared selectively: every listed list is emptied whole, whichever records changed,
' so callers can make one call instead of tracking which caches a change affected. No setup,
' instance or call order is needed before using it.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DestructionApproval_Commit

		''' <summary>
		''' Holds only the Shared method below and has no instance state, so callers use it through
		''' the class name and never need to construct it.
		''' </summary>
		Public Class CacheExpiry

    ''' <summary>
    ''' Runs the Clear calls in sequence with no error handling. If any one throws, the exception
    ''' reaches the caller and every list after that point keeps its items. Nothing here locks
    ''' around the sequence, so code reading these lists while it runs can find some already emptied
    ''' and others not yet cleared.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

            ' The calls run in alphabetical order of type name, with an underscore sorting before
            ' letters. For example, Asset_WebList comes before AssetCheckIn_ByUniqueIdentifier. No
            ' line depends on another, so the order only makes a new entry easy to place and a gap
            ' easy to spot.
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
            ' Each list is emptied as a whole. No key or filter is passed, so entries for records
            ' that did not change are dropped along with the rest.
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' Some name families appear under more than one prefix, such as
            ' ForeignAssetDecisionInProgress and RepatAssetDecisionInProgress here and again under
            ' AssetType. Each is a separate member on a separate type, and each gets its own Clear
            ' call.
            APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The four AssetPreCheckInItem lists are cleared one by one. Clearing one of them has
            ' no effect on the others, so dropping any line here leaves that list's items in
            ' place.
            APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            ' AssetStatus sorts before AssetStorage because "Stat" precedes "Stor", t before o,
            ' which is why the status list sits first in this run.
            APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The set of caches is fixed in this code, not found at run time. A data-layer type
            ' whose CacheItemList is not named in this method is never touched by it, so a new
            ' cached type must get its own line here to be emptied by this call.
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The three DestructionCertificate lists are emptied in the same call as the
            ' destruction-approval and destruction lists in the SalesOrderLine run below. A single
            ' call to this method covers them all.
            APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
            ' DispatchLoad and its list views come before DispatchOrder because "DispatchL"
            ' precedes "DispatchO".
            APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
            APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            ' DispatchOrder_ entries come before DispatchOrderStockLocation_ entries because the
            ' underscore sorts ahead of the letter S. This is the same rule that placed Asset_
            ' entries ahead of AssetCheckIn.
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
            ' Ten Movement types follow, each cleared independently in name order.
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
            ' PickListItem and RepatAssetAction_ValidImport each stand alone in their family in
            ' this method. They are cleared like every other entry, with no special handling.
            APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            ' SalesOrder comes before SalesOrder_Add and the other SalesOrder_ views because a
            ' shorter name that is a prefix of a longer one sorts first.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' The SalesOrderLine run is the longest block, with seventy-five lines from here
            ' through SalesOrderLine_WebAuditTrail. The plain SalesOrderLine list is cleared
            ' first, and each underscore-suffixed view after it gets its own call.
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            ' CheckedInList comes before CheckInChangeList because "Checke" precedes "CheckI", e
            ' before i. A new check-in entry has to follow the same letter-by-letter comparison to
            ' keep its place.
            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            ' Destroyed, DestructionApproval, DestructionApproved and Destruction lists sit
            ' together here by name. ProcessingDestructionList, OperativeDestructionList and the
            ' DispatchDestruction lists sort elsewhere in this run, but all are cleared in the
            ' same call.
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
            ' The ForeignAsset lists are grouped by their shared prefix. ActionText comes first
            ' because "Ac" precedes "Co", "De", "Di" and "Pe".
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
            ' In the Repat entries, RepatList comes before Repatriated_ReportList because "RepatL"
            ' precedes "Repatr". Repatriated comes before RepatriationTransferList because
            ' "Repatriate" precedes "Repatriati", e before i.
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
            ' SalesOrderLineFile comes after every SalesOrderLine_ entry because the underscore
            ' sorts before the letter F.
            APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' The four ServiceContract lists are cleared here as their own family. This is
            ' separate from the SalesOrderLine_ ServiceContract views above, which are different
            ' types with their own calls.
            APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' Twenty-three StockLocation lists follow. They run from delivery pallet through
            ' dispatch, handling unit, item, stock cage and stock layer entries to Summary and
            ' Validate, all in name order.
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
            ' Stocktake entries follow StockLocation because the comparison ignores case. "StockL"
            ' sorts before "Stockt" since l precedes t.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            ' This is the last call. Only when the method returns normally has Clear been called
            ' on every list named above; an exception from any earlier line ends the method before
            ' this one runs.
            APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

		End Sub

    End Class

End Namespace
