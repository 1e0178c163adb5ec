Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Asset_MergeDuplicate
    ''' <summary>
    ''' Holds the cache expiry step for the asset merge-duplicate process. It is the one place that
    ''' names every cached list that the merge's changes can make stale.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Call this only after the merge has been written to the database. A read that runs before
        ''' the write completes can fill a list again with pre-merge rows, and nothing here runs a
        ''' second time to remove them. Each CacheItemList is reached through its type name, so it
        ''' is a Shared member. Clearing it affects every caller in the process, not just the one
        ''' that ran the merge.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' The calls run in sequence with no Try block. An exception from one Clear skips every
            ' list after it, and those lists keep their old data. The entries are kept in
            ' alphabetical order of type name. A new data layer type whose cached rows can hold a
            ' merged asset has to be added here, in its sorted place. Otherwise its list keeps
            ' serving the rows from before the merge. Only the lists named here are cleared, and a
            ' cached list on any type not named keeps its contents.
            APSV.DataLayer.Asset.CacheItemList.Clear
            ' Clear is called with no parentheses, which Visual Basic accepts for a call that
            ' takes no arguments. The asset lists here are separate views: serial number search,
            ' dispatch processing, pallet list, editor, export and others. Each one is cleared by
            ' its own call, and none is relied on to clear another. Removing any one of these
            ' lines leaves that view alone holding pre-merge rows while its neighbours read fresh
            ' data.
            APSV.DataLayer.Asset_AssetSerialNoSearch.CacheItemList.Clear
            APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
            APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
            ' Asset_Editor is cleared in the same way as the list and search views. After a merge,
            ' an editor that reads through this layer loads the record from the database and does
            ' not reuse a copy taken before the rows were combined.
            APSV.DataLayer.Asset_Editor.CacheItemList.Clear
            APSV.DataLayer.Asset_Export.CacheItemList.Clear
            APSV.DataLayer.Asset_List.CacheItemList.Clear
            ' The sort is not strict ordinal order. Underscore counts as coming before any letter,
            ' so Asset_Web precedes AssetCheckIn here, and AssetStorage_Summary_ReportList
            ' precedes AssetStorage_SummaryList. Case is ignored, so Asset_StockTakeSearch
            ' precedes Asset_StocktakeSimpleSearch because the letter after "stocktakes" is e in
            ' the first and i in the second. Follow the same rule when inserting a new name.
            APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
            APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
            APSV.DataLayer.Asset_Query.CacheItemList.Clear
            APSV.DataLayer.Asset_Search.CacheItemList.Clear
            APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear
            APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
            ' Both stocktake search views are cleared. An asset that a merge removed then no
            ' longer appears as a stocktake candidate from a list filled before the merge.
            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
            APSV.DataLayer.Asset_Web.CacheItemList.Clear
            APSV.DataLayer.Asset_WebList.CacheItemList.Clear
            ' The check-in view keyed by unique identifier is cleared next to the general check-in
            ' list. A lookup by identifier after a merge then goes to the database and cannot
            ' return the record that was merged away.
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
            ' AssetEvent and AssetInstance use the bare type name with no suffix, like Asset at
            ' the top of the method. Bare types are cleared alongside their suffixed views, so
            ' both single-record reads and list reads are refreshed.
            APSV.DataLayer.AssetEvent.CacheItemList.Clear
            APSV.DataLayer.AssetInstance.CacheItemList.Clear
            ' The foreign and repat decision-in-progress views come in matching pairs for
            ' AssetModel and AssetType. Related pairs appear again for ConsignmentClient and
            ' SalesOrderLine further down. Sorting spreads them apart, so check the whole method
            ' when adding or removing one of these views.
            APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
            APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
            ' All four pre-check-in item views are cleared: export, full list, search and summary.
            ' This keeps the summary counts in step with the detailed rows they sum.
            APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
            APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
            APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
            APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
            ' The service file and service item views follow. SalesOrderLine_AssetServiceItem,
            ' cleared later, is a separate view and needs its own line.
            APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
            APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
            ' Each storage view is cleared, including the report and summary variants. A storage
            ' report run after the merge then counts the combined asset once and does not use
            ' totals built from the separate rows.
            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
            APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
            APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
            ' Invoice lines and their summaries are cleared along with the asset lists. After a
            ' merge, lines shown for a client then come from the database rather than from a copy
            ' taken before it.
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_MonthlyFee.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear
            ' ClientSIMIMEI and SIMIMEI_RecoveryList sit apart only because of the sort. Both are
            ' cleared in every run.
            APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear
            APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
            ' All three destruction certificate views are cleared, the asset list and the web list
            ' among them.
            APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
            APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
            APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
            ' The dispatch load and dispatch order views come together in sorted order.
            ' DispatchOrderStockLocation names sort after every DispatchOrder_ name because
            ' underscore comes first.
            APSV.DataLayer.DispatchLoad.CacheItemList.Clear
            APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
            APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
            APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
            APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
            APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
            APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
            ' Movement views have a web twin for the conveyor check-in list and the processed
            ' dispatch order list. Both members of each twin are cleared, so the two forms of a
            ' view cannot disagree after a merge.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
            APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
            APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.Movement_List.CacheItemList.Clear
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
            APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
            ' RepatAssetAction_ValidImport is cleared here, and its undo counterpart,
            ' UndoRepatAssetAction_ValidImport, is the final call in the method. Import validation
            ' done after a merge therefore reads current rows in both directions.
            APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
            ' Sales order and sales order line lists make up most of this method. The report,
            ' search, approval and transfer lists are each named one by one, so a list left out of
            ' this run keeps what it held before the merge.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear
            ' SalesOrder_Add holds cached data used while adding an order, and it is cleared along
            ' with the report and search views.
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
            ' The bare SalesOrderLine type starts a long run of line views. Every one of them is
            ' cleared here on its own.
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
            ' All four failed-warranty report lists are cleared: in warranty, non warranty, out of
            ' warranty and unknown warranty. Together they keep any total across the four
            ' categories consistent.
            APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
            ' The operative subtotal and total lists are cleared within the same run, so a later
            ' read rebuilds both from the same data.
            APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
            ' This repat decision view goes with the AssetModel, AssetType and ConsignmentClient
            ' decision views above. All of them are cleared together.
            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
            ' SalesOrderLineFile sorts after every SalesOrderLine_ name because underscore comes
            ' before a letter. It is followed by the transfer line views for invalid import, list
            ' and valid import.
            APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
            APSV.DataLayer.SalesOrderTransferLine_InvalidImport.CacheItemList.Clear
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
            APSV.DataLayer.SalesOrderTransferLine_ValidImport.CacheItemList.Clear
            ' The service contract views come after the sales order lines. They include
            ' ServiceContract_BySalesOrderID, which reads by sales order rather than by asset.
            APSV.DataLayer.ServiceContract.CacheItemList.Clear
            APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
            APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
            APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
            APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
            ' Stock location and stocktake lists are cleared as well. Counts and suggestions built
            ' from the old asset rows are then read again rather than reused.
            APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
            ' The delivery pallet, dispatch layer and dispatch pallet views each have a simple or
            ' list form. Each form is cleared separately.
            APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
            APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
            ' The suggested pallet and cage views are cleared, so a suggestion made after the
            ' merge is computed from current rows.
            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
            APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
            ' The stocktake asset, audit and location views are cleared, along with the
            ' per-location asset count, so counts are rebuilt after a merge.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
            ' The method returns nothing and reports no count. If every call returns normally,
            ' each list named above has been cleared once in this run.
            APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear

        End Sub

    End Class
End Namespace
