Imports GALROREN.Common.DAL.Helpers.Extensions
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace Silos.StockLocation_Overnight
''' <summary>
''' Holds the bulk expiry for the stock-location overnight job. It only clears shared caches and
''' never loads anything, so later reads fetch fresh data and fill the caches again.
''' </summary>
Public Class CacheExpiry

#Region "Methods"

    ''' <summary>
    ''' Every CacheItemList here is reached through its type name, so it is a Shared member.
    ''' Clearing it affects every caller in the process, not just the overnight job. Only the types
    ''' listed below are expired. A new cached type that depends on stock-location data keeps its
    ''' old entries after the overnight run until it is added here. Clearing a cache that is already
    ''' empty simply leaves it empty, so calling this twice in a row does no harm.
    ''' </summary>
    Shared Sub ExpireProcessRelatedCache()
        ' The clears are separate calls with no lock around the set. A read made while this method
        ' runs can find some caches already empty and others still holding old entries. There is
        ' no Try block, so an exception from any Clear stops the method there. The caches earlier
        ' in the list stay cleared, and every cache after that point keeps its old entries.
        Asset.CacheItemList.Clear
        Asset_DispatchOrderProcessing.CacheItemList.Clear
        Asset_DispatchPalletList.CacheItemList.Clear
        Asset_Editor.CacheItemList.Clear
        Asset_Export.CacheItemList.Clear
        Asset_List.CacheItemList.Clear
        Asset_MissingStockLocationID.CacheItemList.Clear
        Asset_OverviewList.CacheItemList.Clear
        Asset_Query.CacheItemList.Clear
        Asset_Search.CacheItemList.Clear
        Asset_StockCageList.CacheItemList.Clear
        Asset_StockTakeSearch.CacheItemList.Clear
        Asset_StocktakeSimpleSearch.CacheItemList.Clear
        AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
        AssetCheckIn_List.CacheItemList.Clear
        AssetEvent.CacheItemList.Clear
        AssetStorage_List.CacheItemList.Clear
        AssetStorage_ReportList.CacheItemList.Clear
        AssetStorage_Summary_ReportList.CacheItemList.Clear
        AssetStorage_SummaryList.CacheItemList.Clear
        CalcStockLocation_StockAnalysis.CacheItemList.Clear
        Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear
        ClientInvoiceLine.CacheItemList.Clear
        ClientInvoiceLine_AssetActivity.CacheItemList.Clear
        ClientInvoiceLine_AssetStorage.CacheItemList.Clear
        ClientInvoiceLine_ExportList.CacheItemList.Clear
        ClientInvoiceLine_PalletStorage.CacheItemList.Clear
        ClientInvoiceLine_ReportList.CacheItemList.Clear
        ' The conveyor configuration entries are cleared here with the other conveyor caches. The
        ' general Config cache is handled separately, at the end.
        Config_ConveyorMode.CacheItemList.Clear
        Config_ConveyorWebDetails.CacheItemList.Clear
        ConveyorOutput.CacheItemList.Clear
        ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
        ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
        DispatchLoad.CacheItemList.Clear
        DispatchLoad_List.CacheItemList.Clear
        DispatchLoad_SimpleList.CacheItemList.Clear
        DispatchOrder.CacheItemList.Clear
        DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
        DispatchOrder_DispatchList.CacheItemList.Clear
        DispatchOrder_List.CacheItemList.Clear
        DispatchOrder_SimpleList.CacheItemList.Clear
        DispatchOrder_StockCageValidate.CacheItemList.Clear
        DispatchOrderStockLocation_LayerList.CacheItemList.Clear
        DispatchOrderStockLocation_List.CacheItemList.Clear
        DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
        DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
        Movement_AssetList.CacheItemList.Clear
        Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
        Movement_DispatchOrderProcessedList.CacheItemList.Clear
        Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
        Movement_DispatchPalletList.CacheItemList.Clear
        Movement_List.CacheItemList.Clear
        Movement_ReportList.CacheItemList.Clear
        Movement_StockCageAssetList.CacheItemList.Clear
        Movement_StocktakeList.CacheItemList.Clear
        PickList.CacheItemList.Clear
        PickList_List.CacheItemList.Clear
        PickListItem.CacheItemList.Clear
        PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
        PickListItem_List.CacheItemList.Clear
        SalesOrder.CacheItemList.Clear
        SalesOrder_Add.CacheItemList.Clear
        SalesOrder_List.CacheItemList.Clear
        SalesOrder_Report.CacheItemList.Clear
        SalesOrder_SalesOrderLoadList.CacheItemList.Clear
        SalesOrder_Search.CacheItemList.Clear
        SalesOrderLine.CacheItemList.Clear
        SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
        SalesOrderLine_AssetServiceItem.CacheItemList.Clear
        SalesOrderLine_AuditTrail.CacheItemList.Clear
        SalesOrderLine_ByAssetID.CacheItemList.Clear
        SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
        SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
        SalesOrderLine_CheckedInList.CacheItemList.Clear
        SalesOrderLine_CheckedInWebList.CacheItemList.Clear
        SalesOrderLine_CheckInEditor.CacheItemList.Clear
        SalesOrderLine_ConveyorList.CacheItemList.Clear
        SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
        SalesOrderLine_DestructionList.CacheItemList.Clear
        SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
        SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
        SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
        SalesOrderLine_List.CacheItemList.Clear
        SalesOrderLine_MissingFileRefID.CacheItemList.Clear
        SalesOrderLine_MoreWorkReq.CacheItemList.Clear
        SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
        SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
        SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
        SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
        SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
        SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
        SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
        SalesOrderLine_RepatList.CacheItemList.Clear
        SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
        SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
        SalesOrderLine_SimpleList.CacheItemList.Clear
        SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
        SalesOrderLine_Summary_ReportList.CacheItemList.Clear
        SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
        SalesOrderLine_Validate.CacheItemList.Clear
        SalesOrderLine_WebAuditTrail.CacheItemList.Clear
        SalesOrderTransferLine_List.CacheItemList.Clear
        ' The StockLocation group below covers cages, pallets, handling units and layers, which
        ' the overnight job changes most directly. Removing any of these lines leaves that view
        ' serving data from before the job ran.
        StockLocation_CheckInArea.CacheItemList.Clear
        StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
        StockLocation_DeliveryPalletLabel.CacheItemList.Clear
        StockLocation_DeliveryPalletList.CacheItemList.Clear
        StockLocation_DispatchLayerList.CacheItemList.Clear
        StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
        StockLocation_DispatchPallet.CacheItemList.Clear
        StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
        StockLocation_DispatchPalletLabel.CacheItemList.Clear
        StockLocation_DispatchPalletList.CacheItemList.Clear
        StockLocation_HandlingUnit.CacheItemList.Clear
        StockLocation_HandlingUnitLabel.CacheItemList.Clear
        StockLocation_HandlingUnitList.CacheItemList.Clear
        StockLocation_ItemList.CacheItemList.Clear
        StockLocation_ItemReportList.CacheItemList.Clear
        StockLocation_SimpleList.CacheItemList.Clear
        StockLocation_StockCage.CacheItemList.Clear
        StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
        StockLocation_StockCageCount.CacheItemList.Clear
        StockLocation_StockCageLabel.CacheItemList.Clear
        StockLocation_StockCageList.CacheItemList.Clear
        StockLocation_StockCageSearch.CacheItemList.Clear
        StockLocation_StockCageSimpleList.CacheItemList.Clear
        StockLocation_StockLayerList.CacheItemList.Clear
        StockLocation_StockLayerSimpleList.CacheItemList.Clear
        StockLocation_StockLocationList.CacheItemList.Clear
        StockLocation_StockTakeSearch.CacheItemList.Clear
        StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
        StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
        StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
        StockLocation_Summary.CacheItemList.Clear
        StockLocation_Validate.CacheItemList.Clear
        StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
        StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
        StockLocationMovement_List.CacheItemList.Clear
        StockLocationMovement_PickListList.CacheItemList.Clear
        StockLocationMovement_ReportList.CacheItemList.Clear
        StockLocationMovement_StocktakeList.CacheItemList.Clear
        ' Both "StockTake" and "Stocktake" spellings appear as separate types. Each one has its
        ' own cache and must be cleared on its own line.
        StockTake.CacheItemList.Clear
        Stocktake_List.CacheItemList.Clear
        StockTake_Simple.CacheItemList.Clear
        Stocktake_SimpleList.CacheItemList.Clear
        StocktakeAsset.CacheItemList.Clear
        StocktakeAsset_FullList.CacheItemList.Clear
        StocktakeAssetAudit.CacheItemList.Clear
        StocktakeItem.CacheItemList.Clear
        StocktakeItem_FullList.CacheItemList.Clear
        StocktakeStockLocation.CacheItemList.Clear
        StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
        StocktakeStockLocation_SimpleList.CacheItemList.Clear
        StocktakeStockLocation_StockCageList.CacheItemList.Clear
        StocktakeStockLocation_StockLocationList.CacheItemList.Clear
        StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
        StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
        StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear
        ' Config is cleared last. If any earlier Clear throws, the configuration cache keeps its
        ' entries. Moving this line earlier changes which caches stay filled when a failure
        ' happens.
        Config.CacheItemList.Clear
    End Sub

#End Region

End Class
End Namespace
