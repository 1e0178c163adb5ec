' Empties, in one fixed pass, the cached item lists of a long set of data-layer classes covering
' addresses, assets, invoices, destruction certificates, movements, sales orders with their lines
' and loads, stock locations and stocktakes. The single Shared method takes no arguments, returns
' nothing and keeps no state of its own. Each step hands one class's CacheItemList to the Clear
' helper in the DAL Extensions module. The steps run one after another with no value passed
' between them, so the only order is the listed one. An exception from any step ends the pass
' early.
Namespace Silos.SalesOrderLoad_Cancel
''' <summary>
''' The class has no fields or instances and only one member, so callers reach the method through
''' the class name and the class serves to group this cancel process's list of caches.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Run through all the caches that might be related to the cancellation of an order and expire them.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' Lines from here on are 142 calls of the same shape, one per line. Each CacheItemList is
        ' reached through its class name rather than through an instance, so it is a Shared
        ' member: clearing it changes what every caller in the process sees, not just the code
        ' path that cancelled the order. Calling Clear through the Extensions module name binds to
        ' that helper even if the list type has a Clear method of its own, so rewriting a line as
        ' CacheItemList.Clear() could change which method runs.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList)
        ' The asset group runs from here through AssetType_ForeignAssetDecisionInProgress, 27
        ' calls. Each variant such as Asset_List or Asset_Search is named on its own line. Nothing
        ' in this method enumerates data-layer classes, so a variant not written here is never
        ' passed to Clear by this pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList)
        ' Query and search style lists are cleared the same way as plain lists. No call filters by
        ' key or by result shape, and whatever each list holds is handed to Clear whole.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList)
        ' Entries follow name order, with underscore variants placed before compound names. For
        ' example, Asset_WebList comes before AssetCheckIn_ByUniqueIdentifier. Keeping a new line
        ' in that order makes a missing or doubled class easy to spot when the list is checked
        ' against the data-layer classes.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList)
        ' The pass reaches beyond order and line data to model-, type- and client-level lists such
        ' as this one and AssetType_ForeignAssetDecisionInProgress below. These lists are as much
        ' part of the cleared set as the SalesOrder ones.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList)
        ' Status and storage lists, including the report and summary variants, follow the same
        ' pattern. The calls have no return value to check, so success is only implied by the
        ' absence of an exception.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList)
        ' The invoice group is 14 calls, through ClientInvoiceSummaryLine_PendingList. The method
        ' does not look at whether the cancelled order was ever invoiced, because no line here is
        ' conditional. Every invoice, invoice-line and invoice web list is cleared on each call of
        ' the method.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList)
        ' Group and line level invoice lists are named separately from ClientInvoice above.
        ' Clearing the parent class's list here is not shown to reach these, so each keeps its own
        ' line.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList)
        ' This is a single client-level list sitting between the invoice and destruction groups,
        ' placed by name order alone.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList)
        ' Destruction certificate lists, 3 calls. No Try block wraps any call. If Clear throws for
        ' DestructionCertificate_List, the lists above it stay cleared, while
        ' DestructionCertificate_WebList and every later list are left as they were. A caller that
        ' needs all caches cleared must treat an exception as a partial pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList)
        ' The movement group is 8 calls, through Movement_StocktakeList, covering asset, check-in,
        ' dispatch, report, stock cage and stocktake movement lists.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList)
        ' The sales order group is 9 calls. The method has no order ID parameter, so these lists
        ' are emptied whole. If order 10 is cancelled, whatever the lists hold for order 11 goes
        ' to Clear as well.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList)
        ' Report and load-list variants of the sales order class are cleared alongside the editing
        ' and search lists. No distinction is made between read-only report data and working data.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList)
        ' The sales order line group is 59 calls, from SalesOrderLine through SalesOrderLineFile,
        ' the largest block in the method. Each line class variant is its own entry, so a new
        ' variant needs its own line here to be included in the cancel pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList)
        ' Check-in lists and editors for lines are cleared here, separate from the asset check-in
        ' list in the asset group. Both are in the same pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList)
        ' Destruction approval and destruction lists for lines are cleared here, apart from the
        ' certificate lists in the destruction group above.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList)
        ' Line-level foreign asset lists sit in this run, apart from the model- and type-level
        ' ForeignAssetDecisionInProgress lists near the top. Both levels are cleared in the same
        ' pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList)
        ' Service contract lists for lines, including the summary form, are cleared here, and
        ' ServiceContract_BySalesOrderID is cleared further down. All are unconditional.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList)
        ' The operative lists, including the subtotal and total summary lists, are cleared
        ' together with the detail lists they sit beside, so none of them keeps entries while the
        ' others are emptied.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList)
        ' The processing lists run through ProcessingSummaryList. As with every other line, the
        ' call does not depend on the result of any earlier call.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList)
        ' Repatriation lists for lines are grouped by name here, with the client-level repat list
        ' cleared earlier in the pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList)
        ' Simple lists, editors, summaries, validation, audit trails and files for lines close the
        ' line group. The web audit trail is listed after the plain one by name order.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList)
        ' The load's own lists (SalesOrderLoad, its List and Search) come after the line lists
        ' only because of name order. No value passes between calls, so their position feeds no
        ' later step.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList)
        ' Service contract and recovery lists keyed or grouped elsewhere are cleared whole here,
        ' with no key passed.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList)
        ' The stock location group is 10 calls, through StockLocation_Validate, covering delivery
        ' pallet, item, stock cage, summary and validation lists.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList)
        ' The suggested stock cage lists are cleared the same way as the plain lists, whatever
        ' keys they were filled with.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList)
        ' The stocktake group is 4 calls and closes the pass.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList)
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList)
        ' This is the last call. The Sub ends once it returns and gives back no result or flag, so
        ' a caller learns of a failure only through an exception raised by one of these calls.
        GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList)

    End Sub

End Class
End Namespace
