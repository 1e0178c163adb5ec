' Empties the in-memory cache lists of a long run of APSV.DataLayer classes, covering assets,
' client invoices, destruction certificates, movements, sales orders and their lines, loads, stock
' locations and stocktakes. One shared method does all of it by calling Clear on each class's
' shared CacheItemList in turn, with no parameters, no return value and no filtering by record.
' The calls run one after another in alphabetical order of class name. No check is made for lists
' that are already empty, so a second call in a row leaves the same result as the first.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrder_RepatriationReportSent
''' <summary>
''' Holds no instance state; its one member is shared, so callers reach it through the class name
''' without creating an object.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Each call empties a whole list, not just the entries for one sales order. Nothing is caught,
    ''' so if one Clear throws, the exception reaches the caller and the lists on the following
    ''' lines keep their entries. No lock is taken either: an entry that other code adds to a list
    ''' after its line has run is still there when the method returns.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Address lookups keyed by sales order are cleared first. The remaining lines follow
        ' alphabetical order of class name, so a new cache class can be placed by its name.
        APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
        ' Asset caches come next, covering single-record, list, search, export, stock-cage and
        ' stocktake views. Each is cleared in full, whichever assets it holds.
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
        APSV.DataLayer.Asset_Web.CacheItemList.Clear()
        APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
        ' Asset check-in, event, model, service and storage caches follow, including the storage
        ' report and summary lists.
        APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        ' Client invoice caches are cleared down to line level, including invoice groups, export
        ' and report lines and pending summary lines. Invoice data held in memory is dropped in
        ' the same call as the sales-order data.
        APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
        APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' Destruction certificate caches are emptied in their asset, plain and web list forms.
        APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
        ' Movement caches cover asset, check-in, dispatch, pallet, report, stock-cage and
        ' stocktake lists.
        APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.Movement_List.CacheItemList.Clear()
        APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' Sales-order header caches, including the add, search, report, recipient and load lists,
        ' are cleared before the much longer run of line-level caches.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
        ' Sales-order line caches form the largest group. They span check-in, conveyor,
        ' destruction, dispatch, foreign-asset, repatriation, service-contract, processing and
        ' audit-trail views, and each is emptied whole.
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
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
        APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        ' The repatriation line lists (owner email, action, decision, dispatch and transfer) are
        ' cleared here among the other line views, not as a separate group.
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
        ' Load, transfer-line and service-contract caches tied to sales orders are cleared after
        ' the line caches.
        APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
        ' Stock location caches cover delivery pallets, item lists, suggested stock cages,
        ' summaries and validation.
        APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' Stocktake caches end the sequence. Once this line returns, every list named in the
        ' method has been emptied in turn, unless an earlier Clear threw.
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
    End Sub

End Class
End Namespace
