Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Manufacturer
    ''' <summary>
    ''' Static cache invalidation for manufacturer changes. Manufacturer data appears inside many
    ''' other cached lists, such as assets, sales order lines, invoices, movements and stocktakes.
    ''' Clearing only the manufacturer lists would leave those views showing the old name or a
    ''' removed manufacturer until their own caches were cleared.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Called after a manufacturer is saved. The entries match the delete method entry for
        ''' entry, except that AssetModel and AssetModel_SimpleList are not cleared here.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each Clear is a separate statement with no error handling. If one throws, the lists
            ' after it keep their cached items and the exception passes to the caller. Entries
            ' follow alphabetical order of the type names, so the two methods can be compared line
            ' by line.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
            ' Clear is called with no argument, so nothing here narrows it to the manufacturer
            ' that was just saved. Each call applies to its whole list, and one save empties all
            ' 95 lists in this method, whichever rows mention that manufacturer.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            ' Each type exposes its own CacheItemList, reached through the type name rather than
            ' an instance. The method therefore needs no object or parameter and can stay Shared
            ' with an empty signature.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            ' Worked failure case: Asset_List is the 6th call. If it throws, the first five lists
            ' have already been cleared, the remaining 89 calls never run, and the manufacturer
            ' lists further down keep the data from before the save.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            ' The order ignores letter case. Asset_StockTakeSearch comes before
            ' Asset_StocktakeSimpleSearch because Search sorts before Simple, not because of the
            ' capital T.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            ' A name that continues with an underscore sorts ahead of one that continues with a
            ' letter. Every Asset_ entry, down to Asset_WebList, therefore comes before
            ' AssetEvent, and a new Asset_ type belongs inside that run to keep both methods
            ' aligned.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' In save, AssetStorage_List is the 17th call. In delete it is the 19th, because
            ' AssetModel and AssetModel_SimpleList sit between AssetEvent and this entry there.
            ' From here on, each delete call sits two positions after its save counterpart.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            ' ClientAsset and its summary list fall between the AssetStorage_ lists and the
            ' invoice lists only because of name order. Nothing in the method groups calls by
            ' screen or table.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_SummaryList.CacheItemList.Clear()
            ' Invoice line lists, exports and reports are cleared on save too, not only on delete.
            ' Cached invoice output would otherwise show the manufacturer data as it was before
            ' the save.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            ' Each invoice view is a separate type with its own list, so the ClientInvoiceLine
            ' call above does not stand in for this one. All four ClientInvoiceLine types need
            ' their own call.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            ' DestructionCertificate_AssetList is the 26th call and the last one before the
            ' manufacturer lists. A throw anywhere up to and including here leaves all four
            ' manufacturer lists holding the values from before the save.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            ' The manufacturer's own lists, including the variant with unknown entries and the
            ' lookups by asset model or model group. They sit among the dependent lists rather
            ' than first, so they are cleared only when every call above has returned without
            ' throwing.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheItemList.Clear()
            ' The by-model lookups are separate types from the main Manufacturer list. Nothing in
            ' this method links them to it, so each gets its own call, and leaving one out would
            ' keep the old manufacturer data in that lookup alone.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_ByAssetModel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
            ' InclUnknown comes after the two By lookups only because of name order. Its position
            ' has no other meaning beyond when it is reached if an earlier call throws.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_InclUnknown.CacheItemList.Clear()
            ' Cleared on save as well as delete. The manufacturer side of a manufacturer-model
            ' pairing changes with either operation.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ManufacturerModel.CacheItemList.Clear()
            ' Movement lists are cleared separately from the asset lists above.
            ' Asset_DispatchPalletList and Movement_DispatchPalletList are two different caches,
            ' and each needs its own Clear.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            ' Movement_DispatchOrderProcessedList is the 33rd call of save. A throw here still
            ' leaves every sales order and sales order line list uncleared, since all of those
            ' come later.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            ' The seven movement lists run from Movement_AssetList to Movement_StocktakeList.
            ' Asset_StockTakeSearch in the asset block and StocktakeAsset at the end are different
            ' types, and each is cleared by its own call.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            ' Sales orders are cleared along with their lines. Order-level lists, reports and
            ' searches are filled separately from the line lists, so clearing the lines alone
            ' would leave these caches unchanged.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            ' The six SalesOrder types take calls 39 to 44 of save. SalesOrder_Add is cleared like
            ' the list, report and search types around it, and its name gives it no exemption.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' The largest block in the method. Each sales order line view, whether check-in,
            ' destruction, dispatch approval, foreign asset, repatriation, operative summary or
            ' audit trail, has its own cache. Each one must be cleared by name, because clearing
            ' SalesOrderLine does not clear any of the others in this code.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            ' The SalesOrderLine block starts at call 45 and runs to SalesOrderTransferLine_List
            ' at call 92. Those 48 calls are just over half of save's 95, so a throw early in the
            ' block leaves most line views uncleared.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            ' The audit trail has two caches, this one and SalesOrderLine_WebAuditTrail near the
            ' end of the block. They sit far apart only because of name order, and both must stay
            ' in the list.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            ' Case is ignored here too. SalesOrderLine_CheckedInWebList comes before
            ' SalesOrderLine_CheckInChangeList because Checke sorts before CheckI once e and i are
            ' compared without case.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            ' Summary lists such as this one and ForeignAssetPendingSummaryList are separate types
            ' from the lists they summarise. Each needs its own Clear even though its detail list
            ' is cleared right next to it.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            ' The subtotal and total views are two caches. Clearing one does not clear the other
            ' in this code, so both calls are needed.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            ' RepatList follows RepatAssetDispatchDestructionList and precedes
            ' RepatriationTransferList, because RepatL sorts before Repatr when case is ignored.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' SalesOrderTransferLine_List is a different type from the SalesOrderLine family. It
            ' closes this block only because Transfer sorts after Line, and it needs the same call
            ' in both methods.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' Service contract assignments and stocktake assets close out the list. They are the
            ' last caches reached, so an exception in any earlier Clear leaves them uncleared.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
            ' ServiceContractAssignment and its _List form are separate caches. They are save's
            ' calls 93 and 94, and they match delete's calls 95 and 96.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
            ' StocktakeAsset is the 95th and final call. There is no early exit, so a normal
            ' return means every Clear in the method ran without throwing.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        End Sub
        ''' <summary>
        ''' Clears every list cleared on save plus AssetModel and AssetModel_SimpleList. Those two
        ''' are the only difference between the methods. A cached list that holds manufacturer data
        ''' and is added to one method but not the other stays stale after the other operation.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' Runs the same kind of sequence as save, 97 calls in total, again with no error
            ' handling. The first 16 calls match save's first 16 in name and order.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            ' If Asset_List throws here, as in the save case, the 91 calls after it never run, and
            ' the AssetModel pair is among them.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            ' AssetEvent is the 16th call in both methods. It is the last point where the two
            ' methods line up one to one.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' These two lists are cleared only on delete. Saving a manufacturer leaves the cached
            ' asset model lists as they are. Deleting one also drops them, so no cached model
            ' keeps pointing at a manufacturer that no longer exists.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel.CacheItemList.Clear()
            ' AssetModel_SimpleList is a separate cache from AssetModel, so the delete path needs
            ' both calls. A throw at call 17 leaves this 18th call and the 79 after it unrun.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_SummaryList.CacheItemList.Clear()
            ' The invoice lists take calls 24 to 28 here, against 22 to 26 in save. They are the
            ' same five types, shifted by the AssetModel pair.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            ' The Manufacturer list is the 29th call here, against the 27th in save. A delete that
            ' fails in any of the first 28 calls leaves the manufacturer's own cached lists
            ' uncleared as well.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_ByAssetModel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_InclUnknown.CacheItemList.Clear()
            ' ManufacturerModel is call 33 here and is cleared on both paths. On delete it joins
            ' the AssetModel pair as the model-related caches this method drops.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ManufacturerModel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            ' SalesOrder opens the order block at call 41, against call 39 in save, and the six
            ' order types follow in the same order as in save.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' The SalesOrderLine block takes calls 47 to 94 here. Pairing each delete call n with
            ' save call n minus 2 checks that the two blocks match name for name.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            ' The destruction and foreign asset views are cleared whole here, just as on save.
            ' Clear takes no argument, so a deleted manufacturer gets no narrower clearing than a
            ' saved one.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            ' SalesOrderLine_WebAuditTrail is call 93 here and pairs with
            ' SalesOrderLine_AuditTrail at call 49. Both audit caches go on delete as on save.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
            ' Call 97 is the last. A normal return from delete means every Clear returned,
            ' including the two AssetModel calls that save never makes.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
