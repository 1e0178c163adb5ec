' Empties the in-memory item caches of a long run of APSV.DataLayer types in one call, so a caller
' can drop everything those types have cached without naming them one by one. The class keeps no
' state of its own. The only state it touches is the shared CacheItemList member on each listed
' data layer type. There is a single entry point, and it takes no arguments, so a caller cannot
' pick a subset: each call empties every listed cache. The work runs in sequence on the calling
' thread, and no locking is done in this class.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StocktakeStockLocation_StockCage

''' <summary>
''' Holds only a Shared method, so it is called without creating an instance, and nothing in the
''' class keeps data between calls.
''' </summary>
Public Class CacheExpiry

#Region " Cache "

    ''' <summary>
    ''' Clears each listed CacheItemList in turn and returns nothing. No line reads the result of
    ''' another, so the order matters only when a Clear throws. An exception ends the method there,
    ''' and every later line in the list keeps its old entries. A data layer type that is not listed
    ''' here keeps its cache, so a new cached type has to be added as another line to be emptied
    ''' along with the rest.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Asset caches come first. They cover the base Asset type and its dispatch, editor,
        ' export, list, overview, search and stocktake search variants, and each line touches only
        ' the cache of the type it names.
        APSV.DataLayer.Asset.CacheItemList.Clear()
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
        APSV.DataLayer.Asset_Export.CacheItemList.Clear()
        APSV.DataLayer.Asset_List.CacheItemList.Clear()
        APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
        APSV.DataLayer.Asset_Query.CacheItemList.Clear()
        APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        ' Check-in, asset event and asset storage caches come next, including the storage report
        ' and summary lists.
        APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        ' The stock analysis calculation cache sits at the end of the asset group and is emptied
        ' with it.
        APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
        ' The client dispatch lookup and the client invoice line caches are cleared together.
        ' These include the asset activity, asset storage, export, pallet storage and report
        ' variants.
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' Conveyor configuration and conveyor output caches are included, so the cached mode and
        ' web detail lists are emptied along with the output lookups.
        APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        ' Dispatch load, dispatch order and dispatch order stock location caches follow. They
        ' cover the list, simple list, validation, layer and stock cage variants.
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        ' Movement caches cover the asset, check-in, dispatch, report, stock cage and stocktake
        ' lists.
        APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.Movement_List.CacheItemList.Clear()
        APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' Pick list and pick list item caches are cleared before the sales order group.
        APSV.DataLayer.PickList.CacheItemList.Clear()
        APSV.DataLayer.PickList_List.CacheItemList.Clear()
        APSV.DataLayer.PickListItem.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
        ' Sales order caches include the add, report, load list and search variants.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Sales order line caches form the largest group. It spans check-in, destruction, dispatch
        ' approval, foreign asset, repatriation, service contract, audit trail and validation
        ' lists, and each one is emptied here.
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' Stock location caches cover check-in areas, delivery and dispatch pallets, handling
        ' units, stock cages, stock layers, suggestions, the summary and validation, along with
        ' their label and count variants.
        APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' Stock location movement caches cover the handling unit, item, pick list, report and
        ' stocktake lists.
        APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        ' Stocktake, stocktake asset, asset audit and stocktake item caches are cleared next,
        ' ahead of the stocktake stock location group.
        APSV.DataLayer.StockTake.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
        APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
        APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        ' Stocktake stock location caches share their name with this namespace. They are cleared
        ' after the other stocktake caches and include the asset count, item count and temporary
        ' stock cage variants.
        APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
        ' Config is cleared last, after every other listed cache. If any earlier Clear throws,
        ' this line does not run and the Config cache keeps its entries.
        APSV.DataLayer.Config.CacheItemList.Clear()
    End Sub

#End Region

End Class

End Namespace
