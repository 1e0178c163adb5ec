' Clears a large, fixed set of caches by calling Clear on the CacheItemList of each data-layer
' type under Global.GALROREN.Common.Helpers.APSV.DataLayer. There are two Shared entry points, one
' for saves and one for deletes. They share most of their entries, and each ends with the same
' block of user, permission and session caches. Control runs straight down each method with no
' branching, parameters or return value, so a call clears every listed cache whichever record
' changed. Neither method catches exceptions, so a failing Clear leaves every cache after it
' untouched.
Namespace Silos.Client
    ''' <summary>
    ''' The class has no fields and only Shared methods, so callers use the class name and never
    ''' create an instance. The state it changes lives in the CacheItemList members of the
    ''' data-layer types it names. A new cached data-layer type needs its own Clear line in
    ''' whichever of the two methods, or both, must drop that type's entries when its data changes.
    ''' Nothing here finds such types automatically.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears the caches below in the order written, one statement at a time. There are no
        ''' arguments to narrow the set, so saving a single record discards cached entries for every
        ''' listed type, not only the one that changed. No exception handling surrounds the lines.
        ''' If, for example, the Asset_Editor Clear throws, Asset_Export, every entry after it and
        ''' the whole security block keep their contents, and the exception reaches the caller.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' Global anchors each path at the root namespace. This file sits inside
            ' GALROREN.Common.DAL.Silos.Client, and a bare GALROREN path is looked up from the
            ' enclosing namespaces first, so a like-named nested namespace could capture it. Keep
            ' new lines in this fully qualified form.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
            ' The same address pair opens the delete method in the same order. The remaining lines
            ' in both methods follow the same grouping by type-name prefix, so reading the two
            ' lists side by side shows where they diverge.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
            ' Each Asset variant is cleared by its own line, and nothing in this method relies on
            ' one Clear reaching another type's list. A new Asset_ variant therefore needs its own
            ' line here, and in the delete method if deletes must reset it too.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            ' Asset_SimpleSearch is cleared here on save but has no counterpart in the delete
            ' method, whose Asset group goes straight from Asset_Search to Asset_StockCageList.
            ' Keep this difference in mind when copying the group between the two methods.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' AssetModel_ByServiceContract is cleared only by this method. The delete method moves
            ' straight from AssetEvent to the AssetPreCheckIn group.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
            ' The AssetPreCheckIn group covers the header caches and the export, full, plain and
            ' summary item lists. It currently matches the delete method's copy entry for entry.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            ' AssetServiceItem and AssetServiceItem_List are cleared only on save. Neither appears
            ' in the delete method, so a delete leaves whatever those two lists hold in place.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheItemList.Clear()
            ' AssetStatus on the line above is cleared by both methods. AssetStatus_CurrentList is
            ' cleared by this method alone.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
            ' The four AssetStorage caches match the delete method's set exactly.
            ' Summary_ReportList and SummaryList differ only in underscore placement, but they are
            ' distinct types and each needs its own line.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            ' CalcStockLocation_StockAnalysis sits alone under its prefix. Both methods clear it
            ' in the same position, between the AssetStorage and Client groups.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            ' The base Client cache and its seven Client_ variants, including the import count and
            ' the two owner lists, appear in the same order in the delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerInclIndustryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_Simple.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            ' The ClientAsset group includes two import-count caches whose names carry TorviNo and
            ' ValbeTro. Use those names exactly as they stand, since each resolves to its own
            ' type. All four ClientAsset entries are shared with the delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_TorviNo_ImportCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_SummaryList.CacheItemList.Clear()
            ' On the save side the ClientAsset entries end here with no ClientAssetModel line.
            ' That cache is cleared only by the delete method, just before its
            ' ClientAssetType_List line.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetType_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientBadgeLabel.CacheItemList.Clear()
            ' Both methods clear the ClientInvoice header caches, including the email,
            ' invoice-web, search and statement-web lists, in the same order. A save and a delete
            ' therefore reset the same invoice header caches.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
            ' On the save side the ClientInvoiceLine group covers the base line cache plus the
            ' asset-activity, export, report and summary variants. The delete method clears those
            ' and five more line caches: AssetStorage, CostPlusTransport, MonthlyFee,
            ' PalletStorage and TonneDestroyed. This method touches none of the five.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
            ' ClientInvoiceLineType_GridList and the three ClientInvoiceSummaryLine caches after
            ' it match the delete method entry for entry.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
            ' Both methods clear the ClientPrice, ClientPriceItem and ClientPriceReview caches,
            ' including their list and full-list variants, identically.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_List.CacheItemList.Clear()
            ' ClientSIMIMEI files under the Client prefix, while SIMIMEI_RecoveryList sits much
            ' later among the S names. A search for SIMIMEI therefore finds two separate lines in
            ' each method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientTypeItem_GridList.CacheItemList.Clear()
            ' ConsignmentClient_RepatAssetDecisionInProgress files under its own prefix, apart
            ' from the other Repat caches further down. Both methods clear it.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The Contact group includes the invoice, repat-owner and statement-approval recipient
            ' lists alongside the base and simple lists. All six entries are shared with the
            ' delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
            ' Both methods clear the three ConveyorOutput caches, the base cache plus the two
            ' named after stock-cage stock locations, in the same order.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            ' DBUser_SimpleList is cleared here in the main run, not in the trailing security
            ' block with the other DBUser caches, and the delete method places it the same way.
            ' Moving it would not change what a successful call clears. It would change only
            ' whether an exception thrown earlier leaves it untouched.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            ' DispatchLoad_List is the only DispatchLoad-prefixed cache. The ByDispatchLoadID
            ' lookups for DispatchOrder, SalesOrderLine and Client are cleared under their own
            ' prefixes elsewhere in the list.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            ' The DispatchOrder group matches the delete method exactly, including the stock-cage
            ' validation cache and DispatchOrderStockLocation_List.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            ' The two ForeignAsset recipient lists are shared with the delete method. So are the
            ' SalesOrder recipient lists with the same suffixes further down.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
            ' ModelGroup, ModelGroup_SimpleList and ModelGroupItem are cleared only on save. The
            ' delete method goes from the ForeignAsset entries straight to the Movement group.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
            ' Both methods clear the eight Movement caches in the same order.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            ' RepatAsset_SuggestedOwnerRecipientList and RepatAssetAllOwner_RecipientList have
            ' similar names but are distinct types. Both methods clear each of them, along with
            ' the action, import-validation and decision caches.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
            ' Both methods clear ReportFile and ReportFile_Pending, side by side.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ReportFile.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
            ' The SalesOrder header caches, from SalesOrder through SalesOrder_Search and
            ' including SalesOrder_Add, match the delete method entry for entry.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' The SalesOrderLine group is the largest here, and it holds every SalesOrderLine
            ' cache the delete method names. The report-list, processing and asset-service-item
            ' variants noted below appear only in this method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            ' SalesOrderLine_AdditionalAsset_ReportList is cleared on save only.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            ' SalesOrderLine_AssetServiceItem is cleared on save only. This matches the
            ' AssetServiceItem caches above, which the delete method also leaves alone.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            ' The four check-in caches (list, web list, change list and editor) are shared with
            ' the delete method. So is SalesOrderLine_LastCheckedIn further down.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            ' This line and the DispatchApproved, Dispatched, ExpectedAsset and four Failed report
            ' lists after it are cleared on save only. Among SalesOrderLine report lists, the
            ' delete method clears only ReceivedAsset_ReportList and Summary_ReportList.
            ' DestructionApprovalList and DestructionList, on either side of this line, are
            ' shared.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
            ' The four Failed report lists differ only in the warranty word: InWarranty,
            ' NonWarranty, OutWarranty and UnknownWarranty. Each is a separate type and needs its
            ' own line.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
            ' The seven ForeignAsset caches for sales-order lines (confirmed, decision,
            ' dispatch-destruction and pending lists, with their summaries) are shared with the
            ' delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            ' Both methods clear the service-contract caches for sales-order lines. These are the
            ' invalid list, the two IsCheckedInServiceContractReq caches and, further down,
            ' OriginalServiceContractList, ServiceContractID and ServiceContractTransferList.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            ' The Operative caches (destruction and processing lists, plus the subtotal and total
            ' summaries) are shared with the delete method, as is MoreWorkReq just above.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            ' Five Processing caches are cleared on save only: CheckInPhotoList,
            ' Complete_ReportList, DestructionList, StocktakeAssetList and SummaryList.
            ' ProcessingForeignAssetDecisionList and ProcessingSearch, interleaved with them, are
            ' cleared by both methods.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
            ' QuarantineList and ReceivedAsset_ReportList are shared with the delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            ' The Repat caches for sales-order lines, from RepatAllOwnerEmailList through
            ' RepatSummaryList and including RepatriationTransferList, match the delete method
            ' entry for entry.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            ' Stored_ReportList here and TriageAsset_ReportList two lines down are cleared on save
            ' only. Summary_ReportList between them is cleared by both methods.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
            ' UndoDispatchApprovalList, Validate and WebAuditTrail close the SalesOrderLine group
            ' in both methods.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' The SalesOrderLoad caches and SalesOrderTransferLine_List come after the
            ' SalesOrderLine group because of their longer prefixes. All four are shared with the
            ' delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' Both methods clear ServiceContract, but from this group the delete method clears
            ' only ServiceContract, ServiceContract_List and ServiceContract_SimpleList.
            ' ServiceContract_BySalesOrderID, the two ServiceContractAssignment caches, the two
            ' ServiceContractItem caches and ServiceContractModel are cleared on save only.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractModel.CacheItemList.Clear()
            ' SIMIMEI_RecoveryList is shared with the delete method. In both methods it sits
            ' between the service-contract entries and the StockLocation group.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' The StockLocation group covers delivery and dispatch pallets, handling units, items,
            ' stock cages, suggestions, summary and validation. All 21 entries match the delete
            ' method in content and order. Label caches are cleared separately from the matching
            ' list caches.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
            ' The six StockLocationMovement caches match the delete method. They are separate
            ' types from the Movement group earlier, so each set needs its own lines.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' Visual Basic identifiers ignore case, so mixing StockTake and Stocktake does not
            ' affect how these names resolve. A line spelled Stocktake.CacheItemList would reach
            ' the same type as StockTake.CacheItemList. StockTake_Simple and Stocktake_SimpleList
            ' are still different types because their suffixes differ.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            ' StocktakeAsset, its full list and its audit cache, then StocktakeItem_FullList and
            ' the stock-location asset count, close the main run in both methods.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            ' This is the last entry before the security block in both methods, so every cache
            ' above is cleared before any user, permission or session cache.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

            'Security
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear()
            ' Because the security caches come last, an exception from any Clear in the main run
            ' leaves all of them untouched. A change that needs these reset even when a data cache
            ' fails would have to reorder or guard these lines.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
            ' The DBUser caches in this block cover the DAL security lookup, the three
            ' Is...EmailPending caches, lists, options and the SQL Server list. DBUser_SimpleList
            ' is the one DBUser cache cleared in the main run instead.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_Options.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' Permissions and RowSecurity are cleared on every save, so saving any record, not
            ' only a user or permission change, discards these lists too.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.CacheItemList.Clear()
            ' SQLUser_Invalid, SQLUser_Missing and UnauthorisedSession complete the block. The
            ' same thirteen security entries, in the same order, end the delete method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            ' After this final Clear the method returns with no result, so the only sign for the
            ' caller that every line ran is that no exception came back.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Follows the same sequential pattern as the save method, with no arguments, no return
        ''' value and no exception handling, but its list differs. It has 233 Clear calls against
        ''' the save method's 258: 31 save-side entries do not appear here, and 6 appear only here,
        ''' ClientAssetModel and five ClientInvoiceLine variants. A cache added to one method is not
        ''' picked up by the other, so each list is edited on its own.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            ' Asset_Search is followed directly by Asset_StockCageList here, because
            ' Asset_SimpleSearch is cleared by the save method only.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            ' After AssetEvent this method goes straight to the AssetPreCheckIn group, since
            ' AssetModel_ByServiceContract is cleared by the save method only.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            ' Only the base AssetStatus cache is cleared here. AssetStatus_CurrentList and the two
            ' AssetServiceItem caches, which the save method clears around this point, are not in
            ' this method.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerInclIndustryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_Simple.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_TorviNo_ImportCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_SummaryList.CacheItemList.Clear()
            ' ClientAssetModel is cleared only by this method. The save method has no line for it,
            ' so a save leaves that list as it was.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetModel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetType_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientBadgeLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            ' ClientInvoiceLine_AssetStorage here, and CostPlusTransport, MonthlyFee,
            ' PalletStorage and TonneDestroyed below, are cleared only on delete. They are
            ' interleaved alphabetically with the ExportList, ReportList and Summary entries that
            ' both methods share.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_MonthlyFee.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientTypeItem_GridList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            ' DBUser_SimpleList keeps the same main-run position as on the save side, apart from
            ' the security block at the end.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
            ' The Movement group follows the ForeignAsset entries directly, because the three
            ' ModelGroup caches that the save method clears in between are not part of this list.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ReportFile.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            ' This method holds only part of the save method's SalesOrderLine group. There is no
            ' AdditionalAsset_ReportList line before AssetMatchTypeID and no AssetServiceItem line
            ' after AssetSerialNoList.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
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
            ' DestructionApprovalList and DestructionList are the only destruction caches cleared
            ' here, and DispatchApprovalList is followed directly by the ForeignAsset entries. The
            ' approved, dispatched, expected and failed report lists are cleared on save only.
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
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            ' ProcessingForeignAssetDecisionList and ProcessingSearch are the only Processing
            ' caches cleared on delete, and QuarantineList comes right after them.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            ' Summary_ReportList is the last SalesOrderLine report list cleared here.
            ' Stored_ReportList and TriageAsset_ReportList, which surround it in the save method,
            ' are not in this list.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' Only three ServiceContract caches are cleared on delete, and the list then moves on
            ' to SIMIMEI_RecoveryList. The assignment, item, model and BySalesOrderID caches are
            ' cleared on save only.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' From here to the end of the main run, the StockLocation, StockLocationMovement and
            ' stocktake entries match the save method in content and order.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' As in the save method, both StockTake and Stocktake spellings appear. Since Visual
            ' Basic ignores case in identifiers, a spelling difference of case alone never makes
            ' two lines name different types.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

            'Security
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear()
            ' The security block matches the save method's and again runs last, so a Clear that
            ' throws anywhere above leaves all thirteen of these caches untouched.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_Options.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' Permissions and RowSecurity are cleared on every delete as well as every save,
            ' whatever record was removed.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            Global.GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            ' After UnauthorisedSession is cleared the method returns. A caller that needs to know
            ' whether every cache was reached can rely only on the absence of an exception.
            Global.GALROREN.Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

        End Sub

    End Class
End Namespace
