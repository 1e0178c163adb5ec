' Empties, in a single shared call, the cached item lists of a long run of APSV.DataLayer types
' covering assets, invoicing, conveyor settings, dispatch loads and orders, movements, pick lists,
' sales orders and their lines, stock locations and pallets, stocktakes and configuration. The
' class holds no state, and its one method reaches every cache through a fully qualified type
' name, so a caller needs no instance and passes no arguments. The Clear calls run one after
' another with nothing between them, and any exception ends the run and reaches the caller.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_CompleteDispatchPallet
    ''' <summary>
    ''' Only holds the shared method below and declares no fields, so nothing is kept between calls
    ''' and each call repeats the full set of clears.
    ''' </summary>
    Public Class CacheExpiry

#Region "External Cache Expiry Calls"

        ''' <summary>
        ''' Issues one Clear per data-layer type, 160 statements read top to bottom. No statement
        ''' uses the outcome of another, so order matters only on failure: with no Try block, an
        ''' exception from any CacheItemList stops the method there and leaves every list further
        ''' down as it was. Clear is written without parentheses, which Visual Basic accepts for a
        ''' call with no arguments, and new entries can follow the same form.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Entries run in alphabetical order of type name, ignoring case and with the
            ' underscore sorting before letters, except Config at the very end. Keeping a new type
            ' in that order makes it easy to confirm whether it is already listed.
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
            ' Check-in, event and storage caches for assets follow the plain Asset group, so
            ' storage summaries and report lists are cleared in the same pass as the asset caches
            ' above.
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
            APSV.DataLayer.AssetEvent.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear
            APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear
            ' Every client invoice line cache is cleared, including the activity, storage and
            ' pallet storage variants and the export and report lists, so no invoice view keeps
            ' entries cached before this call.
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
            ' Conveyor settings and conveyor output caches are included as well, both the plain
            ' output list and the two stock cage variants.
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
            APSV.DataLayer.ConveyorOutput.CacheItemList.Clear
            APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
            APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
            ' Dispatch loads and dispatch orders are cleared with all their list, simple-list,
            ' by-load and validation variants. A single-record cache and the list caches of the
            ' same kind are therefore reset together, rather than one keeping old entries beside
            ' the other.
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
            ' Movement caches cover assets, check-ins moved from the conveyor, processed dispatch
            ' orders in both the normal and web lists, dispatch pallets, reports, stock cages and
            ' stocktakes. All of them are emptied, not only the ones whose names mention dispatch.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
            APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.Movement_List.CacheItemList.Clear
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
            ' Pick lists and pick list items are cleared in the same call, so neither the pick
            ' list caches nor the item caches outlive the other.
            APSV.DataLayer.PickList.CacheItemList.Clear
            APSV.DataLayer.PickList_List.CacheItemList.Clear
            APSV.DataLayer.PickListItem.CacheItemList.Clear
            APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
            APSV.DataLayer.PickListItem_List.CacheItemList.Clear
            APSV.DataLayer.SalesOrder.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
            ' The sales order line group is the largest block. It runs from the asset serial list
            ' through check-in, destruction, dispatch approval, foreign asset, repatriation,
            ' service contract and audit trail lists. A type removed from APSV.DataLayer must also
            ' be removed here, because each line names the type directly and will not compile
            ' without it.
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
            ' Stock location caches span check-in areas, delivery and dispatch pallets, handling
            ' units, items, stock cages, layers, suggestions, summaries and validation. The
            ' dispatch pallet entries, including the complete-or-closed list, are part of this
            ' block.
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
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
            ' Stocktake caches for assets, audits, items and stock locations close the
            ' alphabetical run, so the stocktake count and cage list caches are emptied along with
            ' the rest.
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
            ' Config is the only entry out of alphabetical order and comes after every other type,
            ' so it is the last cache emptied. If an earlier Clear throws, Config keeps its
            ' entries.
            APSV.DataLayer.Config.CacheItemList.Clear
        End Sub

#End Region

    End Class
End Namespace
