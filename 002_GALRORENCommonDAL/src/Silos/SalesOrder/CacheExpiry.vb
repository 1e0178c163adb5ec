' Empties a fixed set of data-layer caches in one step by calling Clear on the CacheItemList
' reached through each of 203 types under GALROREN.Common.Helpers.APSV.DataLayer. A single Shared
' method does all the work, so callers need no instance and no setup before calling it. The calls
' run one after another in the order written, with no branching, no parameters and no return
' value. Nothing is filtered, checked or refilled here; each list is simply left empty for
' whatever code reads or fills it next.
#Region "References"

Imports GALROREN.Common.DAL.Helpers
Imports Newtonsoft.Json
Imports GALROREN.Common.Helpers

#End Region

Namespace Silos.SalesOrder
    ''' <summary>
    ''' Has no instance fields, and its one member is Shared, so the class is used only through its
    ''' name. Every cache is reached by a fully qualified type name, so each reference resolves the
    ''' same way whatever the Imports block contains.
    ''' </summary>
    Public Class CacheExpiry


        'SaveRelated
        Public Shared Sub ExpireSaveRelatedCache()
            ' Takes no arguments and returns nothing; its whole effect is on shared state reached
            ' through type names. The calls run in sequence with no Try block, so an exception
            ' from any Clear stops the method at that point. For example, if the 50th call threw,
            ' the first 49 lists would already be empty and the last 154 would keep their entries.
            ' A caller that needs every list emptied must deal with that partial outcome.
            GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
            ' Clear takes no key, so every entry in a list goes at once, whichever record it was
            ' stored for. The list stays empty until other code adds entries again. The Asset
            ' family starts here and runs through the Asset_ and Asset-prefixed names below.
            GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            ' The lines follow alphabetical order ignoring case, with an underscore sorting before
            ' letters, which is why AssetCheckIn_ByUniqueIdentifier comes after Asset_WebList.
            ' Inserting new lines in the same order keeps repeats and gaps easy to spot.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' Only types named in this method are emptied by it. A data-layer type left out keeps
            ' its cached entries through this call. A new cache that must be emptied along with
            ' these therefore needs its own line here.
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' The ClientInvoice entries run through ClientInvoiceSummaryLine_PendingList. They are
            ' cleared unconditionally, even when nothing invoice-related was involved, because the
            ' method takes no input to decide by.
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
            ' ClientSIMIMEI and SIMIMEI_RecoveryList, further down, sit far apart only because of
            ' the alphabetical layout. Removing either line would leave that list populated after
            ' this method returns.
            GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            ' Destruction certificate lists are emptied in the same call as the
            ' destruction-related SalesOrderLine lists further down, so none of them keeps entries
            ' from before the call.
            GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
            ' There is no grouping by entity beyond alphabetical order, so related names are
            ' scattered. Asset_DispatchPalletList, Movement_DispatchPalletList,
            ' StockLocation_DispatchPalletList and StocktakeStockLocation_DispatchPalletList each
            ' appear in a different run. Search by suffix when checking whether a cache is already
            ' covered.
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
            ' The Movement run includes report, web and stocktake variants, each reached through
            ' its own type name. This method never checks whether a list holds anything before
            ' clearing it.
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            ' PickListItem_DispatchOrderStockLocation and RepatAssetAction_ValidImport sit alone
            ' between the Movement and SalesOrder runs. UndoRepatAssetAction_ValidImport on the
            ' last line pairs with the second of these, so both the import and the undo-import
            ' lists are emptied.
            GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            ' The SalesOrder entries begin here. SalesOrder_Add is among them, so the list reached
            ' through that type is emptied along with the list, search, report and recipient ones.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
            ' The SalesOrderLine run is the longest, with 75 calls ending at
            ' SalesOrderLine_WebAuditTrail. Because the calls have no Try block, a failure
            ' anywhere in this stretch also skips every StockLocation and Stocktake list below.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            ' The report-list entries in this run, such as the destroyed, dispatched, stored and
            ' failed-warranty lists, are emptied with the rest. They are not treated differently
            ' from editor or search lists.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
            ' The foreign-asset lists run from ActionText through PendingSummaryList. They pair
            ' with AssetModel_ForeignAssetDecisionInProgress and
            ' AssetType_ForeignAssetDecisionInProgress near the top, so every list with
            ' ForeignAssetDecision in its name is emptied in the same call.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            ' The service-contract lists on sales order lines are emptied here. The
            ' ServiceContract lists further down are emptied too, so none of them keeps entries
            ' from before the call.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            ' The operative processing and summary lists, including the subtotal and total
            ' variants, are each cleared as a whole. Clear has no per-operative or per-order
            ' filter to narrow it.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            ' The repatriation lists start here and continue through
            ' SalesOrderLine_RepatSummaryList. Together with AssetModel_, AssetType_ and
            ' ConsignmentClient_RepatAssetDecisionInProgress higher up, every list with
            ' RepatAssetDecisionInProgress in its name is emptied in the same call.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            ' Lists behind Validate-named types are emptied as well, here and at
            ' StockLocation_Validate below. After this method returns, neither holds an entry that
            ' was present before the call.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' SalesOrderLineFile follows the SalesOrderLine_ names because, ignoring case, the
            ' underscore sorts before the letter F. It is still part of the same order-line set of
            ' caches.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            ' The SalesOrderLoad lists come after the order-line ones.
            ' SalesOrder_SalesOrderLoadList, higher up, is also emptied, so every list tied to
            ' load names in this method is cleared in the same call.
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' The ServiceContract lists include ServiceContract_BySalesOrderID, alongside
            ' Address_BySalesOrderID on the first line. Each is cleared in full rather than only
            ' for one order, because Clear is called without any identifier.
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' The StockLocation run has 24 calls, covering delivery pallets, dispatch layers and
            ' pallets, handling units, stock cages, stock layers and the suggested-location lists.
            ' It runs only if every call above completed without an exception.
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            ' The stock cage lists include the mixed-asset, by-handling-unit and simple variants.
            ' Asset_StockCageList, Movement_StockCageAssetList,
            ' StocktakeStockLocation_StockCageList and the DispatchOrderStockLocation stock cage
            ' lists are emptied elsewhere in this method.
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
            ' The three Suggested lists are emptied with the others. After this call they hold no
            ' suggestion computed from stock locations cached before it.
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
            ' The Stocktake run has 7 calls and is the last group before the final import list. It
            ' includes StocktakeStockLocation_StocktakeAssetCount, so count lists are cleared the
            ' same way as item lists.
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            ' This is the final call. Once it returns without an exception, Clear has run on every
            ' list named here during this one invocation. No lock is taken, so nothing here stops
            ' other code from adding entries to an earlier list while later lists are still being
            ' cleared.
            GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

        End Sub

    End Class
End Namespace
