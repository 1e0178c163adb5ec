' Empties every cached result list held by a long series of data-layer query types that cover
' assets, check-in, invoicing, conveyors, dispatch, movements, pick lists, sales orders, stock
' locations and stocktakes. A single shared method does the work, so callers need no instance and
' pass no arguments. Each list is reached through its type path, so these caches are state shared
' across the process rather than owned by this class. The calls run in a fixed sequence, and the
' Config cache is emptied after all the others.
Imports GALROREN.Common.DAL.Helpers
Imports DataLayer = GALROREN.Common.Helpers.APSV.DataLayer

Namespace Silos.StockLocation_CompleteDispatchLayer
    ''' <summary>
    ''' Holds no fields and no state of its own; its single method only acts on caches that live in
    ''' the data-layer types.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Clears the caches one after another with no lock taken here, so code reading them
        ''' concurrently may briefly see some lists already empty and others still filled. If any
        ''' Clear call throws, the calls after it do not run and those caches keep their entries.
        ''' Calling it again is harmless, since clearing an empty list leaves it empty.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Asset caches come first; the asset variants cover the editor, export, lists,
            ' searches, stock cages and stocktake searches, and all of them are emptied together
            ' so no asset view keeps entries the others have dropped.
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
            ' Check-in caches are keyed by names that include a unique identifier or a list, and
            ' are emptied alongside the asset caches above.
            DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            DataLayer.AssetEvent.CacheItemList.Clear()
            DataLayer.AssetStorage_List.CacheItemList.Clear()
            DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            ' The stock analysis cache and the client dispatch cache are cleared here, between the
            ' asset group and the invoice lines, following the alphabetical order of the type
            ' names.
            DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
            ' Invoice line caches, including activity, storage, export and report variants, are
            ' emptied so that later reads of these lines find none of the old cached entries.
            DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
            DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
            DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            ' Conveyor configuration caches are emptied here, separately from the general Config
            ' cache, which is cleared only at the very end.
            DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            ' Conveyor output caches, including the lookups by stock cage location ID and by stock
            ' cage location name, are emptied together with the other conveyor caches.
            DataLayer.ConveyorOutput.CacheItemList.Clear()
            DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            ' Dispatch load caches are emptied before the dispatch order caches, though nothing in
            ' this method depends on that order.
            DataLayer.DispatchLoad.CacheItemList.Clear()
            DataLayer.DispatchLoad_List.CacheItemList.Clear()
            DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            ' Dispatch order caches, including the lookup by dispatch load ID and the stock cage
            ' validation, are emptied as a set.
            DataLayer.DispatchOrder.CacheItemList.Clear()
            DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            DataLayer.DispatchOrder_List.CacheItemList.Clear()
            DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            ' Caches that link dispatch orders to stock locations, by layer and by stock cage, are
            ' cleared here.
            DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
            DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
            ' Movement caches cover asset, check-in, dispatch, pallet, report, stock cage and
            ' stocktake views, and are emptied in one block.
            DataLayer.Movement_AssetList.CacheItemList.Clear()
            DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
            DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            DataLayer.Movement_List.CacheItemList.Clear()
            DataLayer.Movement_ReportList.CacheItemList.Clear()
            DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            ' Pick list and pick list item caches, including the item-to-stock-location link, are
            ' emptied together.
            DataLayer.PickList.CacheItemList.Clear()
            DataLayer.PickList_List.CacheItemList.Clear()
            DataLayer.PickListItem.CacheItemList.Clear()
            DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
            DataLayer.PickListItem_List.CacheItemList.Clear()
            ' Sales order header caches come before the much larger sales order line block that
            ' follows.
            DataLayer.SalesOrder.CacheItemList.Clear()
            DataLayer.SalesOrder_Add.CacheItemList.Clear()
            DataLayer.SalesOrder_List.CacheItemList.Clear()
            DataLayer.SalesOrder_Report.CacheItemList.Clear()
            DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' This is the largest block: sales order line caches for audit trails, check-in,
            ' conveyor, destruction, dispatch approval, foreign asset, repatriation, service
            ' contract and validation views. When a new line-level cache type is added, this
            ' method clears it only if a matching line is added here.
            DataLayer.SalesOrderLine.CacheItemList.Clear()
            DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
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
            DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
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
            DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' The transfer line cache sits between the sales order line block and the stock
            ' location block in the alphabetical order.
            DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' Stock location caches cover check-in areas, delivery and dispatch pallets, handling
            ' units, stock cages, stock layers, suggestions, summaries and validation, all emptied
            ' in sequence.
            DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
            DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
            DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
            DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
            DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
            DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
            DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
            DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
            DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
            DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
            DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
            DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
            DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
            DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
            DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            DataLayer.StockLocation_Summary.CacheItemList.Clear()
            DataLayer.StockLocation_Validate.CacheItemList.Clear()
            ' Stock location movement caches are cleared after the stock location caches they
            ' relate to.
            DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' Stocktake asset and item caches, with their full-list and audit variants, are
            ' emptied before the stocktake location caches.
            DataLayer.StocktakeAsset.CacheItemList.Clear()
            DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            DataLayer.StocktakeItem.CacheItemList.Clear()
            DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            ' Stocktake stock location caches, including the asset and item counts and the
            ' temporary stock cage location ID, are emptied as the last named group.
            DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
            DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
            ' The Config cache is cleared last, out of alphabetical order. If a failure stops the
            ' run earlier, this is the first cache to be left untouched.
            DataLayer.Config.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
