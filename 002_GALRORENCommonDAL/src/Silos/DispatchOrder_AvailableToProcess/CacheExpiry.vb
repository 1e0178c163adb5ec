' Empties the CacheItemList of every DataLayer class named in its single shared method, one call
' after another, returning nothing. The class keeps no state of its own, and the method is Shared,
' so callers need no instance. The Clear calls do not depend on each other's results. Order
' matters only when one throws: nothing here catches the exception, so every list after the
' failing line is left untouched. The lists cover addresses, assets, client invoice lines,
' conveyors, dispatch loads and orders, movements, sales orders and their lines, stock locations
' and stocktakes.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.DispatchOrder_AvailableToProcess

''' <summary>
''' Holds no fields or instances; its only member is the shared expiry routine below, inside a
''' region kept for write or delete operations.
''' </summary>
Public Class CacheExpiry

#Region "Write or Delete"

    ''' <summary>
    ''' Clears each listed cache in source order. No arguments are needed because every target is a
    ''' fixed DataLayer member. A cache list is emptied only if it has a line here, so a new
    ''' DataLayer cache that should expire with these needs its own Clear call added.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' The calls are grouped by name prefix, roughly alphabetically. The grouping is only for
      ' reading and has no effect on behaviour.
      DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
      DataLayer.Asset.CacheItemList.Clear()
      DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
      DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
      DataLayer.Asset_Editor.CacheItemList.Clear()
      DataLayer.Asset_Export.CacheItemList.Clear()
      DataLayer.Asset_List.CacheItemList.Clear()
      DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
      DataLayer.Asset_OverviewList.CacheItemList.Clear()
      DataLayer.Asset_Query.CacheItemList.Clear()
      DataLayer.Asset_Search.CacheItemList.Clear()
      DataLayer.Asset_StockCageList.CacheItemList.Clear()
      DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
      DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
      DataLayer.Asset_Web.CacheItemList.Clear()
      DataLayer.Asset_WebList.CacheItemList.Clear()
      ' AssetEvent and the AssetStorage report lists are cleared in the same pass as the Asset
      ' lists. A later read of any of them cannot get an entry held before this call.
      DataLayer.AssetEvent.CacheItemList.Clear()
      DataLayer.AssetStorage_List.CacheItemList.Clear()
      DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
      DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
      ' The client and invoice line caches are emptied here. They sit in the same method as the
      ' dispatch and sales order caches, so none of them outlives the others.
      DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
      DataLayer.ClientInvoiceLine.CacheItemList.Clear()
      DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
      DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
      DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
      DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
      ' The conveyor configuration caches are cleared together with the ConveyorOutput lists. Any
      ' cached mode or web detail is dropped at the same moment as the output entries.
      DataLayer.Config_ConveyorMode.CacheItemList.Clear()
      DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
      DataLayer.ConveyorOutput.CacheItemList.Clear()
      DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
      DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
      DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
      ' The dispatch load, dispatch order and dispatch order stock location caches come next. If
      ' an earlier Clear throws, none of these is reached.
      DataLayer.DispatchLoad_List.CacheItemList.Clear()
      DataLayer.DispatchLoadOrder.CacheItemList.Clear()
      DataLayer.DispatchOrder.CacheItemList.Clear()
      DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
      DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
      DataLayer.DispatchOrder_List.CacheItemList.Clear()
      DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
      DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
      DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
      DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
      DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
      DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
      DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
      DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
      ' Every Movement list is emptied, including report and stocktake variants. Any read that
      ' went through these lists after this point will not find entries cached before it.
      DataLayer.Movement_AssetList.CacheItemList.Clear()
      DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
      DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
      DataLayer.Movement_List.CacheItemList.Clear()
      DataLayer.Movement_ReportList.CacheItemList.Clear()
      DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
      DataLayer.Movement_StocktakeList.CacheItemList.Clear()
      ' This pick list cache is cleared between the movement and sales order groups, so it is
      ' dropped along with both.
      DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
      ' SalesOrder caches, including the Add and Search variants, are emptied before the much
      ' longer SalesOrderLine group.
      DataLayer.SalesOrder.CacheItemList.Clear()
      DataLayer.SalesOrder_Add.CacheItemList.Clear()
      DataLayer.SalesOrder_List.CacheItemList.Clear()
      DataLayer.SalesOrder_Report.CacheItemList.Clear()
      DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
      DataLayer.SalesOrder_Search.CacheItemList.Clear()
      ' The longest run of calls clears every SalesOrderLine cache listed here. Because each is a
      ' separate statement, a failure partway through leaves the lines after it filled.
      DataLayer.SalesOrderLine.CacheItemList.Clear()
      DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
      DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
      DataLayer.SalesOrderLine_List.CacheItemList.Clear()
      DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
      DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
      DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
      DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
      ' The StockLocation caches, including the dispatch pallet lists and the summary, are cleared
      ' after all the sales order line caches.
      DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
      DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
      DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
      DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
      DataLayer.StockLocation_ItemList.CacheItemList.Clear()
      DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
      DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
      DataLayer.StockLocation_Summary.CacheItemList.Clear()
      ' The StockLocationMovement lists are emptied separately from the plain StockLocation ones.
      ' Each cache object has its own CacheItemList.
      DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
      DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
      DataLayer.StockLocationMovement_List.CacheItemList.Clear()
      DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
      DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
      DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
      ' The stocktake caches are the last group. When this method returns without an exception,
      ' every list named above has had Clear called on it once.
      DataLayer.StocktakeAsset.CacheItemList.Clear()
      DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
      DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
      ' This is the final call. After it, control returns to the caller with no result and no
      ' signal of which lists held entries.
      DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
    End Sub

#End Region

End Class

End Namespace
