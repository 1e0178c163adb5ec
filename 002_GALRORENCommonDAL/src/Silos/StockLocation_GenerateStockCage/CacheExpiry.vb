' Clears the CacheItemList of every APSV data-layer class listed below, reaching each one through
' the APSVDataLayer alias, in a single shared method that takes no arguments and returns nothing.
' The caches cover assets, asset check-in and storage, client invoice lines, conveyor settings and
' output, dispatch loads and orders, movements, pick lists, sales orders and their lines, stock
' locations, stock-location movements and stocktakes, with Config handled last. The calls run one
' after another with no error handling. If one Clear throws, the method stops and every cache
' after it keeps its current entries. The method keeps no state of its own, so calling it twice in
' a row has the same effect as calling it once.
Imports GALROREN.Common.DAL.Helpers
Imports APSVDataLayer = GALROREN.Common.Helpers.APSV.DataLayer

Namespace Silos.StockLocation_GenerateStockCage
''' <summary>
''' Has no fields or instance members; callers use the shared method directly without creating an
''' object.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Callers get no result and no count of cleared items. After a normal return, each
    ''' CacheItemList named below has had Clear called on it exactly once in this call. No lock is
    ''' taken here, so another thread can add an entry to a cache that has already been cleared
    ''' before the method returns.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' The base Asset cache is cleared together with all of its list, search, export and
        ' stock-cage variants. This way no Asset_ cache is left holding entries after the others
        ' have been emptied.
        Call APSVDataLayer.Asset.CacheItemList.Clear()
        Call APSVDataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        Call APSVDataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        Call APSVDataLayer.Asset_Editor.CacheItemList.Clear()
        Call APSVDataLayer.Asset_Export.CacheItemList.Clear()
        Call APSVDataLayer.Asset_List.CacheItemList.Clear()
        Call APSVDataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        Call APSVDataLayer.Asset_OverviewList.CacheItemList.Clear()
        Call APSVDataLayer.Asset_Query.CacheItemList.Clear()
        Call APSVDataLayer.Asset_Search.CacheItemList.Clear()
        Call APSVDataLayer.Asset_StockCageList.CacheItemList.Clear()
        Call APSVDataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        Call APSVDataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        ' The two AssetCheckIn caches are cleared here: one keyed by unique identifier and one
        ' list.
        Call APSVDataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        Call APSVDataLayer.AssetCheckIn_List.CacheItemList.Clear()
        Call APSVDataLayer.AssetEvent.CacheItemList.Clear()
        ' The AssetStorage list and report caches include both summary forms. All four are cleared
        ' so that the detail and summary reports are emptied together.
        Call APSVDataLayer.AssetStorage_List.CacheItemList.Clear()
        Call APSVDataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        Call APSVDataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        Call APSVDataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        ' Only the stock-analysis cache of CalcStockLocation is cleared, and only one Client
        ' cache, the one keyed by dispatch load.
        Call APSVDataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
        Call APSVDataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        ' Every ClientInvoiceLine cache in the list is cleared, including the activity,
        ' asset-storage, pallet-storage, export and report forms.
        Call APSVDataLayer.ClientInvoiceLine.CacheItemList.Clear()
        Call APSVDataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        Call APSVDataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
        Call APSVDataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        Call APSVDataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
        Call APSVDataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' Conveyor configuration caches (mode and web details) are cleared before the
        ' ConveyorOutput caches, including the two keyed by stock-cage stock location. Nothing
        ' below reads from a cache, so moving a line does not change the result of the method.
        Call APSVDataLayer.Config_ConveyorMode.CacheItemList.Clear()
        Call APSVDataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
        Call APSVDataLayer.ConveyorOutput.CacheItemList.Clear()
        Call APSVDataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        Call APSVDataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        ' The DispatchLoad caches come before the DispatchOrder ones, and the
        ' DispatchOrderStockLocation layer and stock-cage caches follow them. All of them are
        ' cleared, whatever their key.
        Call APSVDataLayer.DispatchLoad.CacheItemList.Clear()
        Call APSVDataLayer.DispatchLoad_List.CacheItemList.Clear()
        Call APSVDataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrder.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrder_List.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        Call APSVDataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        ' The Movement caches cover asset, conveyor check-in, processed dispatch order, pallet,
        ' report, stock-cage and stocktake forms, and each one is emptied.
        Call APSVDataLayer.Movement_AssetList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_List.CacheItemList.Clear()
        Call APSVDataLayer.Movement_ReportList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        Call APSVDataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' The PickList header and item caches are cleared together, including the item cache keyed
        ' to dispatch-order stock locations.
        Call APSVDataLayer.PickList.CacheItemList.Clear()
        Call APSVDataLayer.PickList_List.CacheItemList.Clear()
        Call APSVDataLayer.PickListItem.CacheItemList.Clear()
        Call APSVDataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        Call APSVDataLayer.PickListItem_List.CacheItemList.Clear()
        ' The SalesOrder caches come first, including the Add cache, followed by the long run of
        ' SalesOrderLine caches.
        Call APSVDataLayer.SalesOrder.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrder_Add.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrder_List.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrder_Report.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Each SalesOrderLine list, editor, approval, foreign-asset, repatriation,
        ' service-contract, audit and validation cache is cleared. Any new SalesOrderLine cache
        ' must be added here explicitly, or it is left out.
        Call APSVDataLayer.SalesOrderLine.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_List.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        Call APSVDataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' This is the only SalesOrderTransferLine cache cleared.
        Call APSVDataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' The StockLocation caches cover check-in areas, delivery and dispatch pallets, dispatch
        ' and stock layers, handling units, items, stock cages, suggestions, summary and
        ' validation. Labels and counts are cleared along with the lists.
        Call APSVDataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_ItemList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_SimpleList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCage.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_Summary.CacheItemList.Clear()
        Call APSVDataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' The StockLocationMovement caches are cleared for handling-unit stock cages, item
        ' locations, pick lists, reports and stocktakes.
        Call APSVDataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocationMovement_List.CacheItemList.Clear()
        Call APSVDataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        Call APSVDataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        ' Visual Basic identifiers are not case-sensitive, so the StockTake and Stocktake prefixes
        ' name the same identifier stem. Two entries here cannot be told apart by letter case
        ' alone.
        Call APSVDataLayer.StockTake.CacheItemList.Clear()
        Call APSVDataLayer.Stocktake_List.CacheItemList.Clear()
        Call APSVDataLayer.StockTake_Simple.CacheItemList.Clear()
        Call APSVDataLayer.Stocktake_SimpleList.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeAsset.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeItem.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        ' The StocktakeStockLocation caches include the asset and item counts and the temporary
        ' stock-cage location ID cache. All of them are cleared along with the lists.
        Call APSVDataLayer.StocktakeStockLocation.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        Call APSVDataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
        ' Config is cleared last, apart from the alphabetical run above. Because no call here
        ' reads a cache, its position does not change the result when every call succeeds.
        Call APSVDataLayer.Config.CacheItemList.Clear()

    End Sub

End Class
End Namespace
