' Empties a fixed set of in-memory caches held by the data-layer types under
' GALROREN.Common.Helpers.APSV.DataLayer, so that everything those types had cached before the
' call is discarded in one step. The one shared method reaches each CacheItemList through its type
' name, so every list lives at type level and is shared by every caller in the same application
' domain. The calls run strictly in sequence with no values passed between them, so their order
' changes nothing unless one of them throws.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation
''' <summary>
''' Holds no state of its own, and its one member is Shared, so callers never construct an instance.
''' All the caches it empties live on other types.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Takes no key or ID, so it cannot target the entries for a single record: each listed cache
    ''' is emptied whole, and the next use of any of these types starts from an empty list. There is
    ''' no Try block, so if any Clear call throws, the exception goes to the caller and every list
    ''' after that line keeps its old contents.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' Each Asset_ variant has its own CacheItemList, separate from Asset's. Clearing Asset
        ' alone would leave the processing, editor, list, search and export variants still holding
        ' entries, so each variant is cleared by name.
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
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        ' The check-in and asset event lists are distinct from the Asset lists above and are
        ' cleared explicitly. No Clear here spreads from one list to another.
        GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        ' The storage summary and report lists each keep their own entries, so they are emptied
        ' together with the plain storage list.
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        ' Every client invoice line view is cleared in one run. As a result, none of them keeps
        ' entries after the others have been emptied by this method.
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' Configuration lists for the conveyor are reset here along with the transactional caches.
        ' Configuration read through these types is therefore also dropped by this method.
        GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        ' Dispatch loads, dispatch orders and their stock-location lists are cleared as one block.
        ' A type left off this run would keep its entries until something else clears it.
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        ' Movement lists cover assets, pallets, stocktakes and reports as separate caches, and
        ' each one needs its own Clear call.
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' Pick lists and pick list items are emptied together with the dispatch order
        ' stock-location link, which has its own list under PickListItem_.
        GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
        ' SalesOrder_Add is cleared like the read and list types. Every type named here is reset
        ' whatever kind of operation it backs.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' This is the largest group. The method names each type by hand and does not discover
        ' them, so a new SalesOrderLine_ type, or any other type with a CacheItemList, is left
        ' untouched until a matching Clear line is added here.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' The transfer line list is a type of its own, separate from the SalesOrderLine_ ones just
        ' above, and is cleared on its own line.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' Stock location caches for check-in areas, pallets, handling units, stock cages, layers
        ' and suggestions are each held on a separate type. Each one is cleared individually, so
        ' the block grows by one line per new type.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' Stock location movement lists are cleared apart from the Movement_ lists earlier,
        ' because they belong to different types with their own CacheItemList.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        ' Stocktake asset, item and stock-location caches, including the count and temporary-ID
        ' variants, are cleared as the last alphabetical group.
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
        ' Config is cleared last, after the alphabetical run. No call depends on another, so this
        ' position matters only when an earlier Clear throws, since that leaves this list as it
        ' was.
        GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear()

    End Sub

End Class
End Namespace
