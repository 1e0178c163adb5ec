' Empties the in-memory result caches of a fixed, hand-kept set of data-layer classes in one call,
' so that later reads through those classes are not served from entries cached before the call.
' The single shared method takes no arguments and returns nothing. It walks the list in source
' order and calls Clear on each class's shared CacheItemList. The classes cover assets, check-in,
' dispatch loads and orders, movements, sales orders and their lines, service contracts, stock
' locations and stocktakes. Callers need no setup or instance, but any cache not named in the list
' keeps its contents.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetOriginatorClientEmailSent
''' <summary>
''' Holds no fields and keeps no state of its own. All the state it touches lives in the shared
''' lists of the data-layer classes, so it never needs to be instantiated.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears each listed cache wholesale rather than by key. With no parameter, one changed record
    ''' costs every cached entry in all 185 lists, and the next read through each class must rebuild
    ''' its data however that class does so. CacheItemList is reached through the type name, so it
    ''' is a shared member, and each clear is seen by every caller in the process. If one Clear call
    ''' throws, the remaining lines do not run and those caches keep their contents.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' Lines run in case-insensitive alphabetical order of class name. For example,
        ' Asset_WebList sorts before AssetCheckIn_ByUniqueIdentifier because the underscore
        ' compares lower than the letter c. A new class belongs at its sorted position, which
        ' makes a missing or repeated entry easier to spot.
        Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
        ' Each check-in class keeps its own list, separate from the asset lists above, so clearing
        ' those does not empty these. A check-in query class left out of this method keeps serving
        ' its cached rows after the call.
        Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        ' The model decision-in-progress cache exists in a foreign and a repatriation form, and
        ' both are cleared. The matching pair for asset types appears further down, so all four
        ' are emptied together.
        Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' Pre-check-in items are cached separately in export, full, search and summary form.
        ' Clearing one list does not touch the others, so each of the four needs its own call.
        Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        ' Service file and service item caches, including the item list form, are cleared before
        ' the status and storage caches that follow.
        Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        ' Current-status and storage caches come next, each report and summary form with its own
        ' list. A new storage report class needs a line here too.
        Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' Client invoice line caches include the asset-activity, export and report forms. Queries
        ' through these classes would otherwise keep returning results cached before the call.
        Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' ClientSIMIMEI and SIMIMEI_RecoveryList are separate classes at different sorted
        ' positions. Each is cleared on its own line.
        Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' Destruction certificate caches cover the asset list, the list and the web list, each
        ' held separately.
        Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
        ' Dispatch load caches, then dispatch order and dispatch-order stock-location caches, are
        ' cleared one after another. Nothing in this method reads a cache, so their relative order
        ' only matters if a call throws.
        Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        ' The stock-location caches tied to dispatch orders include layer, full stock-cage and
        ' stock-cage forms. These are distinct from the StockLocation classes cleared later.
        Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        ' Movement caches are held per view, with the plain list and web list variants kept apart.
        ' Both the conveyor check-in and the dispatch-order-processed pairs are cleared.
        Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' Pick list, repatriation action import and sales order caches follow. Their undo
        ' counterpart for repatriation import is the final entry.
        Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
        ' Every class listed, whatever its name, exposes a CacheItemList cleared the same way, and
        ' SalesOrder_Add is no exception.
        Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Sales order line caches form the largest block, running through report lists, approval
        ' lists and editor lookups. All are emptied regardless of which line or order changed.
        Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
        ' Foreign-asset caches for sales order lines cover action text, confirmed, decision,
        ' dispatch-destruction and pending views, plus summary forms. A summary and its full list
        ' are separate caches and both are cleared.
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        ' Service-contract related caches on sales order lines are cleared here, apart from the
        ' ServiceContract classes themselves further down. The invalid, original and checked-in
        ' requirement views are each held separately.
        Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        ' Operative caches include the sub-total and total summary lists. Both are cleared so that
        ' neither keeps figures cached before the call.
        Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        ' Repatriation caches for sales order lines mirror the foreign-asset set above, with
        ' action, decision, dispatch-destruction and summary forms. The transfer lists for
        ' repatriation and service contracts are cleared just after.
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' The line-file cache and the transfer-line list cache are distinct classes from
        ' SalesOrderLine. Each is cleared on its own line.
        Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' Service contract caches include the form looked up by sales order, so data reached from
        ' the sales order side is emptied as well.
        Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
        ' Stock location caches cover delivery and dispatch pallets, handling units, stock cages
        ' and stock layers, each with list and simple-list forms. The suggested-location caches
        ' are also cleared, so the next suggestion is read fresh through its class.
        Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' Stocktake caches cover the asset, audit and stock-location forms, including the
        ' per-location asset count. Each is a separate shared list.
        Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        ' Final entry. Once it returns, every listed list has had Clear called. A class appended
        ' here rather than at its sorted place would still be cleared, since no call depends on
        ' another.
        Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

    End Sub

End Class
End Namespace
