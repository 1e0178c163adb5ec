' Empties the cached entries held by a fixed set of APSV.DataLayer types in one call. A single
' shared method walks 205 types in turn and calls Clear on the CacheItemList that each type
' exposes. Nothing is read, returned or computed. This class keeps no state of its own: every
' piece of state it touches lives on the data-layer types. The calls run one after another with no
' error handling, so if any Clear throws, the walk stops there and the caches below that point
' keep their entries.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers.Extensions

Namespace Silos.SalesOrderLine_UpdateServiceContract
    ''' <summary>
    ''' Has no fields and no instance members, so an instance offers nothing beyond what the shared
    ''' method already gives; callers use the method through the class name.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Takes no arguments, so it cannot narrow the work to one sales order line or one
        ''' contract: every listed cache is cleared whatever changed. The set is hard-coded. A
        ''' data-layer type is affected only if it has its own line below, so any new cached type
        ''' that must be emptied at the same moment needs a line added here.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Entries follow the alphabetical order of the type name, with underscore-suffixed
            ' names sorting before longer names such as AssetCheckIn_. That makes it quick to
            ' check whether a type is already listed before adding it. Clear is called
            ' unconditionally, with no check for an already empty list, so calling this method
            ' twice in a row simply repeats all the calls.
            APSV.DataLayer.Asset.CacheItemList.Clear()
            ' The bare Asset type and each of its suffixed variants are listed separately. Nothing
            ' shown here links them, so clearing Asset does not reach Asset_List or any other
            ' variant, and each one needs its own line.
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
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' AssetModel and AssetType appear only in their suffixed forms. No line clears a
            ' CacheItemList on a bare AssetModel or AssetType, so such a cache would be left as it
            ' is by this method.
            APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The Client, Conveyor and DestructionCertificate types that follow are cleared in the
            ' same pass as the asset types. The calls are not grouped under any shared helper, so
            ' removing a whole family means deleting each of its lines one by one.
            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
            ' Dispatch load, dispatch order and dispatch-order stock location types are cleared
            ' together here. The StockLocation dispatch pallet and layer types further down are
            ' separate entries and are not covered by these lines.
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
            APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
            APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
            ' Movement types list web and non-web variants as separate entries, such as
            ' CheckInMovedFromConveyorList and its WebList twin. A new web variant needs its own
            ' line, just like its non-web partner.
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
            APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
            ' SalesOrder_Add is cleared the same way as the list and report types around it. This
            ' method treats every listed CacheItemList identically, whatever the type is named
            ' for.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' If Clear on SalesOrderLine threw, every type from
            ' SalesOrderLine_AdditionalAsset_ReportList down to UndoRepatAssetAction_ValidImport
            ' would keep its entries. Every type above this line would already have been cleared.
            ' The caller would see the exception with the caches left in that split state.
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
            ' The foreign-asset and repatriation entries are spread through the SalesOrderLine
            ' block by name rather than kept together by topic. When checking which of them are
            ' covered, search the whole block, not just one stretch.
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
            ' SalesOrderLine_ServiceContractID and SalesOrderLine_ServiceContractTransferList are
            ' the SalesOrderLine entries named after service contracts. The ServiceContract types
            ' themselves come after SalesOrderTransferLine_List.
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
            ' SalesOrderLineFile sorts after every SalesOrderLine_ entry because the underscore
            ' comes before letters in this ordering. It is a separate type with its own cache and
            ' its own line.
            APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' ServiceContract and its related types (Assignment, Item and Model, with their list
            ' and import variants) are emptied in the same call as the sales order line caches.
            ' After a successful return, neither side keeps entries from before the call.
            APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractModel.CacheItemList.Clear()
            ' ServiceItem and ServiceItemFailureCategory are listed next to
            ' FailureCategory_ByServiceItem further up. Each holds its own CacheItemList, so all
            ' three lines are needed to empty all three.
            APSV.DataLayer.ServiceItem.CacheItemList.Clear()
            APSV.DataLayer.ServiceItem_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
            APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
            APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' The StockLocation entries cover delivery pallets, dispatch layers and pallets,
            ' handling units, stock cages and stock layers. The Suggested lookups are cleared too,
            ' so none of these types keeps entries from before the call.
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
            ' The Stocktake types sort after every StockLocation entry because "Stockt" orders
            ' after "StockL". StocktakeStockLocation sits among them, not with the StockLocation
            ' block.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            ' This is the final call. Only when it returns without throwing has every listed cache
            ' been cleared. The method then ends with nothing to report, so a caller cannot tell
            ' how many entries were removed.
            APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
