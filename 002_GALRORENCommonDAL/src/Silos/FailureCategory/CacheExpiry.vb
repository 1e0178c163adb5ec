' Empties a fixed set of shared caches held on types under APSV.DataLayer, one Clear call per
' type. The two public methods are shared, take no arguments and return nothing; they clear the
' same 84 caches in the same order, grouped by name prefix. No instance state, locking or
' exception handling is involved, so the work is only that sequence of Clear calls, and its effect
' is seen by all code in the process that reads those caches.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.FailureCategory
    ''' <summary>
    ''' Holds no fields of its own. The only state it changes is each data-layer type's
    ''' CacheItemList, reached through the type name, so it is shared rather than per instance.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Expire the cache for items that need to be expired on a save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' Each Clear empties the whole cache for that type, not just the entries tied to the
            ' record that was saved, so no entry stored before this call survives it. If a
            ' CacheItemList is Nothing or a Clear call throws, the exception leaves the method at
            ' that point, and every cache listed after it keeps its entries.
            APSV.DataLayer.Asset.CacheItemList.Clear()

            ' Each list, search, editor and export view under the Asset prefix gets its own line.
            ' Nothing finds these types automatically, so a new cached type that must be emptied
            ' on a save needs its own line here and usually the matching line in
            ' ExpireDeleteRelatedCache.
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

            ' AssetEvent, AssetServiceItem and the AssetStorage list, report and summary caches
            ' come next. They are cleared as separate types even though their names share the
            ' Asset prefix.
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()

            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()

            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

            ' The four ClientInvoiceLine caches are cleared on every save, whatever kind of record
            ' was saved, because the method takes no argument to narrow the set.
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

            ' The ConveyorOutput caches, including the two keyed by stock cage location, are
            ' emptied completely. No single entry is removed, so a lookup by any location starts
            ' empty after this point.
            APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()

            APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()

            APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()

            ' DispatchOrder_StockCageValidate is the only DispatchOrder-prefixed cache this method
            ' clears.
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()

            ' The three FailureCategory caches and, further down, the two
            ' ServiceItemFailureCategory caches are cleared in the same pass as all the others.
            ' After the method returns, none of these caches holds an entry stored before the
            ' call.
            APSV.DataLayer.FailureCategory.CacheItemList.Clear()

            APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()

            APSV.DataLayer.FailureCategory_List.CacheItemList.Clear()

            ' The Movement caches cover asset, dispatch, pallet, report, stock cage and stocktake
            ' views. All seven are cleared regardless of which of them a save touched.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()

            APSV.DataLayer.Movement_List.CacheItemList.Clear()

            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()

            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()

            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()

            ' The SalesOrderLine group is the largest block, 34 calls from here through
            ' SalesOrderLine_WebAuditTrail. Removing or reordering a line here changes which
            ' caches keep their entries if an earlier Clear throws.
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()

            ' SalesOrderLine_List sits in the middle of the SalesOrderLine block. A new
            ' SalesOrderLine cache can go anywhere in the block, because no Clear call here
            ' depends on another having run first.
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()

            ' SalesOrderTransferLine_List has its own prefix, so clearing any SalesOrderLine cache
            ' above does not stand in for this call.
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

            APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()

            APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()

            ' The StockLocation caches, covering item lists, stock cages, suggested dispatch
            ' pallets and the summary, are cleared as a group of eight.
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

            ' StocktakeAsset is the last cache cleared. Once this call returns without an
            ' exception, all 84 caches in the list are empty.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Expire the cache for items that need to be expired on a delete.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' Runs the same Clear sequence as ExpireSaveRelatedCache, type for type and in the
            ' same order. Its effect is therefore identical to that method's, and keeping the two
            ' lists in step is a manual task. A cache added to only one method stays filled after
            ' the other kind of change.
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

            APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()

            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()

            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()

            APSV.DataLayer.AssetEvent.CacheItemList.Clear()

            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()

            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

            APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()

            APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()

            APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()

            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()

            ' FailureCategory, FailureCategory_ByServiceItem and FailureCategory_List are cleared
            ' here as they are on a save. Any lookup against these three caches after a delete
            ' finds them empty.
            APSV.DataLayer.FailureCategory.CacheItemList.Clear()

            APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()

            APSV.DataLayer.FailureCategory_List.CacheItemList.Clear()

            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()

            APSV.DataLayer.Movement_List.CacheItemList.Clear()

            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()

            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()

            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()

            ' This is the start of the same 34-line SalesOrderLine block as in the save method. An
            ' exception partway through still leaves every later cache, including the
            ' StockLocation group, holding its old entries.
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()

            ' SalesOrderTransferLine_List and the two ServiceItemFailureCategory caches after it
            ' follow the same order as in the save method.
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

            APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()

            APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()

            ' The eight StockLocation caches are cleared as a block here as well, in the same
            ' order as on a save.
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

            ' This is the final call, matching the end of ExpireSaveRelatedCache. When it returns,
            ' the delete path has emptied exactly the same set of caches that a save empties.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()

        End Sub
    End Class
End Namespace
