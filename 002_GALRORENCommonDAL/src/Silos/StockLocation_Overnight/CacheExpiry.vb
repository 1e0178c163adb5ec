' Empties the in-memory cache lists held by a long run of APSV.DataLayer types, so that cached
' asset, order, dispatch, stock-location and stocktake results are dropped in one call. A single
' shared method does all the work by calling Clear on each type's CacheItemList in a fixed
' sequence. The sequence is roughly alphabetical by type name, with Config placed last. The class
' keeps no state of its own. The lists it touches are reached through type names rather than
' instances, so every caller of the data layer sees the same emptied lists afterwards.
Imports GALROREN.Common.DAL.Helpers.Extensions
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace Silos.StockLocation_Overnight
''' <summary>
''' Holds only the shared expiry routine, so there is nothing to construct and callers invoke
''' CacheExpiry.ExpireProcessRelatedCache() directly.
''' </summary>
Public Class CacheExpiry

#Region "Methods"

    ''' <summary>
    ''' Declared without an access modifier, which VB treats as Public for a class member. The calls
    ''' run strictly in order and nothing catches exceptions, so if one Clear throws, every list
    ''' after it keeps its entries and the error reaches the caller. Only the 164 lists named here
    ''' are touched. A data-layer type whose CacheItemList is left off this sequence keeps its
    ''' cached entries across a call, so a new cached type must be added here to be expired with the
    ''' rest.
    ''' </summary>
    Shared Sub ExpireProcessRelatedCache()
        ' Clear is called without parentheses, which VB accepts for a call with no arguments. The
        ' asset group comes first: the base Asset cache and its dispatch, editor, export, list,
        ' query, search and stocktake variants, followed by the check-in, event and storage lists
        ' up to AssetStorage_SummaryList.
        APSV.DataLayer.Asset.CacheItemList.Clear
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
        APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.Asset_Editor.CacheItemList.Clear
        APSV.DataLayer.Asset_Export.CacheItemList.Clear
        APSV.DataLayer.Asset_List.CacheItemList.Clear
        APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
        APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
        APSV.DataLayer.Asset_Query.CacheItemList.Clear
        APSV.DataLayer.Asset_Search.CacheItemList.Clear
        APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
        APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
        APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
        APSV.DataLayer.AssetEvent.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
        ' The stock-analysis calculation cache stands alone between the asset and client groups
        ' because of where its name falls in the ordering, not because it depends on either
        ' neighbour.
        APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear
        ' Client dispatch and every client invoice-line view (activity, storage, export, pallet
        ' storage and report) are expired together, so none of them can keep entries while a
        ' sibling view is emptied.
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
        ' These conveyor configuration lists are separate types from the Config list cleared at
        ' the end. Emptying one has no effect on the other, which is why both appear in the
        ' sequence.
        APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
        APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
        ' This block covers dispatch loads, dispatch orders and the dispatch-order stock-location
        ' lists, including layer and stock-cage views, in the same order as their type names.
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
        ' Movement history lists, covering asset, check-in from conveyor, processed dispatch
        ' orders, pallets, reports, stock cages and stocktakes, are dropped here as one group.
        APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
        APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
        APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
        APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
        APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.Movement_List.CacheItemList.Clear
        APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
        APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
        APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
        ' The pick list header, its list view and the pick-list item caches are cleared together.
        APSV.DataLayer.PickList.CacheItemList.Clear
        APSV.DataLayer.PickList_List.CacheItemList.Clear
        APSV.DataLayer.PickListItem.CacheItemList.Clear
        APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
        APSV.DataLayer.PickListItem_List.CacheItemList.Clear
        ' Sales-order caches, covering add, list, report, load list and search, come before the
        ' much larger sales-order-line block that follows.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
        ' This is the largest group, with 41 consecutive sales-order-line lists running up to
        ' SalesOrderLine_WebAuditTrail. Among them are the foreign-asset, repatriation,
        ' destruction, dispatch-approval and service-contract lists. SalesOrderTransferLine_List
        ' follows it as a separate type.
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
        ' This block holds 32 stock-location lists, covering check-in areas, delivery and dispatch
        ' pallets and their labels, handling units, items, stock cages and layers, suggestions,
        ' summary and validation. The StockLocationMovement lists come immediately after as their
        ' own group.
        APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
        APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
        ' These six stock-location movement lists, from handling-unit stock cages through
        ' stocktake, are distinct from the Movement lists cleared earlier. Both sets are needed
        ' for the movement data to be fully expired.
        APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
        ' This stocktake group has 17 lists covering the stocktake itself, its assets, audits,
        ' items and stock locations. VB resolves identifiers without regard to case, so the mixed
        ' StockTake and Stocktake spellings cause no mismatch. The names that differ here are
        ' still separate types because of their suffixes.
        APSV.DataLayer.StockTake.CacheItemList.Clear
        APSV.DataLayer.Stocktake_List.CacheItemList.Clear
        APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
        APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
        APSV.DataLayer.StocktakeItem.CacheItemList.Clear
        APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear
        ' Config is cleared after every other list, out of the otherwise alphabetical order.
        ' Because it is last, an exception from any earlier Clear leaves the Config cache
        ' untouched. New entries can go anywhere in the sequence, since nothing in this method
        ' depends on their position beyond that.
        APSV.DataLayer.Config.CacheItemList.Clear
    End Sub

#End Region

End Class
End Namespace
