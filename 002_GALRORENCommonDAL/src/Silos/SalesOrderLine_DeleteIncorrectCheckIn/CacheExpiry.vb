Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_DeleteIncorrectCheckIn
    ''' <summary>
    ''' Declares no fields and no constructor logic, so nothing needs to be created before use; the
    ''' one member is Shared and is called on the class itself.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Runs each Clear in source order with no Try block. An exception from any call ends the
        ''' method there: the lists above it stay cleared and every list below it keeps its entries,
        ''' and the caller has no way to tell from this method how far it got. For example, if
        ''' SalesOrder's Clear throws, the classes from Asset through RepatAssetAction_ValidImport
        ''' have already been cleared, while SalesOrder and everything after it are untouched. No
        ''' lock is taken here, so the clears do not happen as one step, and a reader running
        ''' between two calls can see some lists emptied and others not.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The Asset group starts here. The base Asset class and each of its search, list,
            ' editor, export, dispatch, stock cage and stocktake variants is reached through its
            ' own name. As far as this code shows, clearing one of them does not clear another, so
            ' each variant needs its own line.
            GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_AssetSerialNoSearch.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear
            ' Check-in, event and instance classes get separate lines from the Asset group above.
            ' A class left off this list keeps whatever its CacheItemList holds after this method
            ' returns.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetInstance.CacheItemList.Clear
            ' The model and type decision-in-progress classes come in foreign and repat pairs,
            ' here and again further down for AssetType. When one half of a pair is added or
            ' removed, check the other half so the two stay cleared together.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
            ' Each of the four pre-check-in item classes (export, full list, search, summary) is
            ' cleared on its own line. Because each name is fully qualified, renaming or deleting
            ' one of these classes breaks the build here instead of silently skipping a clear.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
            ' Service file and service item caches, including the code-and-failure list and export
            ' forms, are cleared next. Running this block again would only call Clear on lists
            ' that are already cleared.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_CodeAndFailureExport.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_CodeAndFailureList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
            ' Storage caches cover both the detail and the summary forms, each as a plain list and
            ' as a report list. All four forms plus the base AssetStorage class are named, so a
            ' new storage view needs its own line here.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
            ' Client invoice line caches (asset activity, storage, export, report, summary and the
            ' pending summary list) are cleared as one block. ClientSIMIMEI and ConsignmentClient
            ' follow because of where they sort by name, not because they depend on the invoice
            ' lines.
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
            ' Destruction certificate caches include the asset list, the plain list and the web
            ' list. None of the calls reads a value produced by an earlier call, so moving this
            ' block elsewhere in the method changes only which lists survive if an earlier call
            ' throws.
            GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
            ' The dispatch block clears load, order and order-stock-location caches, including the
            ' layer, stock cage and stock cage full lists. The order of these lines matters only
            ' when an exception stops the method partway.
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
            ' FailureCategory_ByServiceItem is cleared on its own, separately from the
            ' ServiceItemFailureCategory classes further down. Clearing one of them has no effect
            ' on the other.
            GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear
            ' The movement caches cover check-in moves from the conveyor, processed dispatch
            ' orders, dispatch pallets, stock cage assets, stocktakes and reports, each in plain
            ' and, where present, web form.
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
            ' The pick list item cache and the repat import-validation cache are cleared here. The
            ' matching undo import-validation class is cleared at the very end of the method, so
            ' if any call between the two throws, the second one is skipped.
            GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
            ' Sales order caches (base, add, list, report, load list and search) come before the
            ' much larger sales order line block. Clearing SalesOrder does not reach
            ' SalesOrderLine, because each is named separately.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
            ' The sales order line block is the largest run in the method and holds one Clear per
            ' line class. A new line class added to the data layer is not cleared by this method
            ' until a matching call is written here.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
            ' The checked-in, check-in change, check-in editor and conveyor lists are cleared
            ' next, followed by the destroyed and destruction approval report caches.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
            ' Visual Basic matches names without regard to case. Adding a line that differs from
            ' an existing one only in letter case would name the same class and clear the same
            ' list twice.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
            ' The four failed-warranty report caches (in warranty, non-warranty, out of warranty,
            ' unknown) are separate classes. Each one has to be named; clearing one does not clear
            ' the others.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
            ' The foreign asset caches are cleared as one run, covering action text, confirmed,
            ' decision, dispatch-destruction and pending lists with their summary forms. The repat
            ' caches further down mirror this run and are named separately.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
            ' The service contract requirement and invalid-contract lists for sales order lines
            ' are cleared here. These are separate from the ServiceContract classes cleared later
            ' in the method.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
            ' The operative and processing lists, including the summary subtotal and total lists,
            ' photo, search and stocktake asset lists, are each cleared on their own line.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
            ' The quarantine and received-asset report caches are cleared, then the repat run that
            ' mirrors the foreign asset run above, including the owner email list, transfer list
            ' and repatriated report.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
            ' This is the tail of the sales order line block: service contract ID and transfer,
            ' simple list, stock layer editor, stored, summary and triage reports, undo dispatch
            ' approval, validate and web audit trail.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
            ' Line file and transfer line caches have names outside the SalesOrderLine_ prefix, so
            ' a search for that prefix alone would miss them.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
            ' The service contract caches include the by-sales-order lookup as well as the simple
            ' and full list forms.
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
            ' Service item caches and the service item failure category caches are cleared
            ' together, each in its base and list form.
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceItem.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceItem_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear
            ' The SIM and IMEI recovery list is cleared separately from ClientSIMIMEI above,
            ' because the two are different classes.
            GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
            ' The stock location block covers delivery pallets, dispatch layers and pallets,
            ' handling units, items, stock cages and layers, the suggestion lookups, the summary
            ' and validate. Every one of these is named individually.
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
            ' The stocktake caches mix the spellings StockTake and Stocktake. Because of
            ' case-insensitive matching, a new entry should be checked against the existing names
            ' so it does not repeat one under a different case.
            GALROREN.Common.Helpers.APSV.DataLayer.StockTake.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
            ' This is the last call, and it runs only if every Clear above it finished without
            ' throwing. The method returns nothing, so a normal return is the only sign that all
            ' the named lists were cleared.
            GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear
        End Sub

    End Class

End Namespace
