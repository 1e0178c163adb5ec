' Calls Clear on the CacheItemList of each of 142 types under
' GALROREN.Common.Helpers.APSV.DataLayer, one statement per type, from a single shared method that
' takes no arguments. The named types cover addresses, assets, client invoices, destruction
' certificates, movements, sales orders with their lines and loads, service contracts, stock
' locations and stocktakes. The class keeps no state of its own, so a caller needs no instance and
' no setup before the call. No statement passes data to another. The fixed sequence therefore
' decides only how far the clearing got if one call throws part way through.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_Overnight
''' <summary>
''' Has no fields, constructor or instance members, so it only serves as a home for the shared
''' expiry method.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Takes no sales order ID or other key, so every listed cache is cleared whole rather than for
  ''' one record. Only the types named below are touched. A cached type that should expire with
  ''' these must be added here by hand, because nothing in the method discovers them. An exception
  ''' from any Clear call ends the method there: the lists above it are already cleared and the
  ''' statements below it do not run.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    ' This list is cleared whole even though its name is keyed by sales order ID, because the
    ' method has no ID with which to pick out one order's entries. Clear is written without
    ' parentheses, which Visual Basic accepts for a method call with no arguments.
    GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear
    ' The Asset group starts here and runs through Asset_WebList. No call in it relies on another,
    ' so its order has no effect on the end state when every call returns.
    GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear
    ' Search and web-list variants are cleared alongside the editor and export variants. Removing
    ' one of these lines would leave that variant's cached entries in place after this method
    ' runs.
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear
    ' This line begins a run of types whose names extend Asset without an underscore: check-in,
    ' event, service file and item, status, storage and the foreign asset decision types.
    GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
    ' The status and storage caches, including both report lists, are cleared in the same pass as
    ' the asset records above.
    GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
    ' The ClientInvoice group begins here, covering the invoice, its email, web, search and
    ' statement lists, its groups, its lines and the pending summary lines. It is cleared in the
    ' same call as the sales order data, so callers cannot expire one without the other.
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear
    ' Single ConsignmentClient entry, cleared between the invoice and destruction certificate
    ' groups.
    GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
    ' The three DestructionCertificate lists are cleared together, covering the asset list, the
    ' plain list and the web list.
    GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
    ' The Movement group runs from here through Movement_StocktakeList, covering check-in,
    ' dispatch, stock cage, report and stocktake movement lists.
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
    ' The SalesOrder group includes SalesOrder_Add alongside the lists, report and search, so
    ' every one of these caches is emptied at once.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear
    ' The largest group begins here. Each SalesOrderLine view, through
    ' SalesOrderLine_WebAuditTrail, is cleared with its own statement. No wildcard or loop exists,
    ' so a view missing from this run is not cleared by this method.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
    ' Destruction, dispatch approval and foreign asset views follow one after another. Each is a
    ' separate list, so clearing one has no bearing on the others here.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
    ' The Operative and Processing views, including the summary subtotal and total lists, are
    ' cleared in the same sequence as the rest of the line views.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
    ' The repatriation views run through SalesOrderLine_RepatriationTransferList and are followed
    ' by the service contract views.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
    ' The line file and SalesOrderLoad caches, with the load list and search, come after the last
    ' line view.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear
    ' The transfer line list and the service contract list keyed by sales order ID are also
    ' cleared whole, for the same reason as the address list at the top.
    GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
    ' This name is used as it stands. Its list is cleared like every other entry in the sequence.
    GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
    ' The StockLocation group runs from here through StockLocation_Validate, covering delivery
    ' pallet, item, stock cage suggestion, summary and validation caches.
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
    ' The stocktake caches close the sequence, covering the asset, full list, audit and
    ' per-location asset count.
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
    ' This is the final call. Once it returns without an exception, Clear has been called exactly
    ' once on each of the 142 listed lists.
    GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
  End Sub
End Class
End Namespace
