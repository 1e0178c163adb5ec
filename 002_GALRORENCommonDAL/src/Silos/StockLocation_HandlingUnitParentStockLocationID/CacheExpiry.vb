' Empties the shared CacheItemList of 228 data-layer types under
' GALROREN.Common.Helpers.APSV.DataLayer in a single call, so no entry stored in any of those
' lists before the call is left afterwards. CacheExpiry holds no state of its own. Its one Shared
' method reaches each list through a fully qualified Global path and calls Clear on it, one
' statement after another. Callers pass nothing and get nothing back, not even a count of removed
' entries. The clears run strictly top to bottom, so one that throws leaves every list below it as
' it was.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_HandlingUnitParentStockLocationID
    ''' <summary>
    ''' The class has no fields and no instance members, so an instance adds nothing and callers
    ''' reach it through the Shared method alone. Adding a data-layer type that owns a CacheItemList
    ''' means adding one line below, because nothing here finds those types by itself.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Takes no arguments and reaches every list by type name rather than through an instance.
        ''' Its effect is therefore shared by all code in the process that uses these types, not
        ''' limited to one caller or record. No list is checked before its Clear, so each one is
        ''' emptied whether or not it holds anything. The method cannot target a single type or
        ''' entry: it is all of them or none.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The Global prefix anchors each path at the root namespace. The name then resolves
            ' the same way from inside Silos.StockLocation_HandlingUnitParentStockLocationID and
            ' GALROREN.Common.DAL, where a relative GALROREN or Common could bind to a nested
            ' namespace with the same name. Keep the prefix on any line added to this method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            ' Each variant type keeps a separate list. Clearing Asset at the top of the block
            ' leaves Asset_List, Asset_Search and the other Asset_ types untouched, which is why
            ' each variant gets its own line here.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            ' Asset_Search and Asset_SimpleSearch differ only in their suffix but are distinct
            ' types, each with its own list. Dropping either line would leave that list's entries
            ' in place while the one beside it is emptied.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            ' The AssetCheckIn_ types follow the Asset_ block. Apart from Config at the very end,
            ' lines run in type-name order, so a new type can be slotted in by name and a missing
            ' one found by scanning.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' The AssetModel_ pair and the AssetType_ pair further down share the suffixes
            ' ForeignAssetDecisionInProgress and RepatAssetDecisionInProgress. They are still four
            ' separate types, and all four lists are cleared.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            ' AssetStatus_CurrentList and the AssetStorage_ lists are emptied in the same
            ' unconditional way. No line depends on the result of another, so order matters only
            ' when a Clear throws part-way through.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' CalcStockLocation_StockAnalysis sits by name between the AssetType and Client
            ' blocks. Nothing here groups lists by how they relate, so its position changes
            ' nothing unless a Clear above or at it fails.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
            ' The ClientInvoiceLine block clears the base type and five suffixed variants. Each is
            ' a separate list, and emptying the base list alone would not reach them.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            ' Config_ConveyorMode and Config_ConveyorWebDetails are types of their own, apart from
            ' Config. Clearing them here does not empty Config's list; that happens only on the
            ' final line.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The three ConveyorOutput lists are cleared one after another.
            ' ConveyorOutput_ByStockCageStockLocationID and
            ' ConveyorOutput_StockCageStockLocationName are distinct from the base ConveyorOutput
            ' list.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            ' The DestructionCertificate_ lists each need their own call. No Clear here cascades
            ' from one type to another.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
            ' DispatchLoad and its two list variants come before the six DispatchOrder types. Each
            ' holds its own entries and is emptied separately.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            ' The four DispatchOrderStockLocation_ lists sort after every DispatchOrder_ name,
            ' because the underscore forms fall before the longer DispatchOrderStockLocation
            ' names, which keeps the alphabetical layout.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
            ' Worked failure case for the Movement_ block: Movement_List is the 73rd call. If its
            ' Clear throws, the 72 lists above are already empty, while the 155 below it, Config
            ' included, still hold their entries.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            ' PickList, PickList_List, PickListItem and the two PickListItem_ variants are five
            ' separate types. All five are cleared even though their names overlap.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
            ' RepatAssetAction_ValidImport here and UndoRepatAssetAction_ValidImport near the end
            ' are distinct types. Both lists are emptied, placed apart by name order rather than
            ' side by side.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            ' SalesOrder_Add owns a CacheItemList like the list and search types around it. It is
            ' emptied by the same unconditional Clear with no special handling.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' SalesOrderLine begins the longest run in the method: 75 consecutive clears, through
            ' SalesOrderLine_WebAuditTrail. A throw anywhere inside it stops the run at that
            ' point.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            ' SalesOrderLine_CheckedInList and SalesOrderLine_CheckedInWebList are separate lists.
            ' Both are cleared so that neither keeps entries the other has lost.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
            ' The four SalesOrderLine_Failed…Warranty_ReportList types are each cleared. Leaving
            ' any of them out would keep only that list's entries while its three siblings are
            ' emptied.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
            ' The SalesOrderLine_ForeignAsset types from here through
            ' SalesOrderLine_ForeignAssetPendingSummaryList are eight distinct lists. All of them
            ' are cleared in name order.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
            ' SalesOrderLine_List is emptied here alongside the many filtered and report variants
            ' around it. Clearing it does not reach any of them.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            ' The SalesOrderLine_Repat types that follow are each cleared by name.
            ' SalesOrderLine_Repatriated_ReportList and SalesOrderLine_RepatriationTransferList
            ' sort between RepatList and RepatSummaryList.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
            ' SalesOrderLine_ServiceContractID and SalesOrderLine_ServiceContractTransferList are
            ' distinct from the ServiceContract types cleared a few lines below.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' SalesOrderLineFile and SalesOrderTransferLine_List come after the whole
            ' SalesOrderLine_ run because of name ordering, not because they must be cleared
            ' later.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' The four ServiceContract lists are cleared together. SIMIMEI_RecoveryList follows
            ' and is separate from ClientSIMIMEI, which was emptied earlier.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' The StockLocation_ block runs through StockLocation_Validate: 33 consecutive clears
            ' covering the check-in, delivery pallet, dispatch, handling unit, stock cage and
            ' stock layer lists.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            ' StockLocation_HandlingUnit and its Label and List variants are cleared the same way
            ' as every other list. The method makes no distinction between entities when emptying.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
            ' The StockLocation_StockCage types take up eight consecutive lines. Each variant,
            ' such as StockCageCount or StockCageSearch, holds its own list and is cleared on its
            ' own.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
            ' StockLocation_StockLocationList, StockTakeSearch and the three Suggested lists are
            ' cleared before StockLocation_Summary and StockLocation_Validate close the block.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
            ' The six StockLocationMovement_ lists follow the StockLocation_ block. They are
            ' separate from the Movement_ lists cleared earlier in the method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' Visual Basic identifiers ignore case, so StockTake and Stocktake spell the same
            ' name. StockTake, Stocktake_List, StockTake_Simple and Stocktake_SimpleList are
            ' distinct only because of their suffixes.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            ' StocktakeAsset, StocktakeAsset_FullList and StocktakeAssetAudit are three lists.
            ' Each is cleared before the StocktakeItem pair.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            ' The StocktakeStockLocation base type and its seven variants close the name-ordered
            ' run. Among them are the two count lists and the TempStockCageStockLocationID list.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
            ' UndoRepatAssetAction_ValidImport is the last type in name order. Every line above
            ' it, from Asset onward, has already run by the time it is cleared.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
            ' Config is cleared last, as call number 228. It runs only if all 227 earlier calls
            ' finish without throwing, so any failure above leaves Config's entries in place.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear()
        End Sub
    End Class

End Namespace
