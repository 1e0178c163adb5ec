' Empties the cached results of a fixed list of data-layer types in one pass, covering assets and
' their check-in, service and storage views, client invoice lines, destruction certificates,
' dispatch loads and orders, movements, sales orders and their lines, service contracts, stock
' locations and stocktakes. One shared method does all of it, with no parameters, no return value
' and no state of its own. It calls Clear on the CacheItemList reached through each type name, one
' statement after another in alphabetical order of type. Nothing picks out particular records, so
' every entry in each listed cache is dropped, not only those touched by a given change. There is
' no error handling, so if one Clear throws, the caches before it are already empty and those
' after it keep their contents.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_UndoDestructionApproval
''' <summary>
''' Carries no fields and no instance members; its single shared method is called on the class
''' itself, so it never needs to be constructed.
''' </summary>
Public Class CacheExpiry
''' <summary>
''' Works only by side effect: each statement clears one type's cache, and no statement uses the
''' outcome of another. Their order matters only for which caches are already empty if an exception
''' cuts the run short. Coverage is exactly the list written here: a data-layer type whose
''' CacheItemList is not named below keeps its entries after this call, so a new cached type that
''' must expire with the rest needs its own line.
''' </summary>
Public Shared Sub ExpireProcessRelatedCache()
  ' Asset caches come first: the base Asset type, then its processing, pallet, editor, export,
  ' list, search, stock-cage, stocktake and web views. Each is addressed through its type name
  ' rather than an instance, so the clearing is not tied to any one object.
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
  ' Asset check-in, event, model and pre-check-in caches follow, including the foreign-asset and
  ' repat decision-in-progress variants of AssetModel.
  GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
  ' Service, status and storage caches come next, and the storage list, summary and report forms
  ' are emptied in the same run.
  GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
  ' The AssetType decision-in-progress pair mirrors the AssetModel pair above and is cleared in
  ' the same run.
  GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
  ' Client invoice line caches, including the asset activity, export and report lists, are dropped
  ' together with the client SIM/IMEI cache and the consignment client repat decision cache.
  GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
  ' Destruction certificate caches are cleared in their asset-list, list and web-list forms.
  GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
  ' Dispatch load, dispatch order and dispatch order stock location caches are cleared as one run,
  ' covering the by-load, stock-cage validation, layer and stock-cage list variants.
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
  ' Every movement cache is emptied here, from the asset and conveyor check-in lists through the
  ' dispatch, pallet, report, stock-cage and stocktake lists, in both plain and web form where a
  ' web variant exists.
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
  ' Pick list item, repat import validation and sales order caches follow; the sales order entries
  ' cover the base type plus the add, list, report, load list and search variants.
  GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
  ' Sales order line caches form the largest block, running from the base SalesOrderLine type
  ' through every list, report, editor, summary and validation variant named after it. A run that
  ' reaches the end leaves none of them holding an entry.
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
  ' The destroyed, destruction approval, destruction approved and destruction list caches sit
  ' here, followed by the dispatch approval, dispatch approved and dispatched report lists.
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
  ' The expected asset report cache and the four failed report caches, split by warranty state,
  ' are cleared back to back.
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
  ' Foreign asset caches for sales order lines cover the action text and the confirmed, decision,
  ' dispatch destruction and pending lists, each with its summary form where one exists.
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
  ' Service contract checks, last check-in, list, missing file reference, more work required and
  ' the operative, processing and quarantine lists follow in name order.
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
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
  ' Repat caches come next: the owner email list, action list and text, decision in-progress and
  ' review lists, dispatch destruction, repat list, repatriated report, transfer and summary.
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
  ' The last sales order line caches cover service contract ID and transfer, the simple list, the
  ' stock layer editor, the stored, summary and triage reports, the undo dispatch approval list,
  ' validation and the web audit trail.
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
  ' Sales order line files, sales order transfer lines, service contracts in base, by-sales-order,
  ' list and simple list form, and the SIM/IMEI recovery list are cleared before the stock
  ' location block.
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
  ' Stock location caches cover delivery and dispatch pallets, dispatch and stock layers, handling
  ' units, item lists, stock cages in their many list forms, suggested pallet and cage lookups,
  ' the summary and validation.
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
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
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
  ' Stocktake asset, asset audit and stocktake stock location caches, including the dispatch
  ' pallet, stock cage and asset count views, are cleared next.
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
  GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
  ' The undo repat import validation cache is cleared last. Reaching the end of the method means
  ' Clear returned for every cache above; no later step here confirms or refills any of them.
  GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
End Sub
End Class
End Namespace
