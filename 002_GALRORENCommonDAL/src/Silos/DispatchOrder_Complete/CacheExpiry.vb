' Empties the CacheItemList of each DataLayer member named in its single shared routine. These
' cover assets, addresses, invoice lines, conveyor settings and output, dispatch loads and orders,
' movements, pick lists, sales orders and their lines, stock locations and stocktakes. It keeps no
' state of its own, and its only effect is on those shared caches, so a caller can invoke it
' without creating an instance or doing any setup. The clears run one after another in the written
' order, and no value passes from one clear to the next.
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchOrder_Complete
''' <summary>
''' The class has no fields and only a Shared method, so it acts as a plain container and never has
''' to be constructed to be used.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' The routine takes no arguments and returns nothing, so it clears each listed cache whole
    ''' rather than only the entries for one order, and callers cannot narrow it to a single
    ''' dispatch order or sales order. If any Clear call raises an exception, the lines after it do
    ''' not run and those caches keep their entries.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()


        ' Address data looked up by dispatch order is dropped first. The remaining lines are
        ' grouped by entity in roughly alphabetical order, so a new cache can be placed beside its
        ' neighbours without affecting the others.
        DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
        ' The asset family is listed one member at a time, from the single-asset entry through the
        ' list, search, export, web and stocktake views. Any new asset view must be added here by
        ' hand to be cleared as well.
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
        DataLayer.AssetEvent.CacheItemList.Clear()
        DataLayer.AssetStorage_List.CacheItemList.Clear()
        DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        ' Client and invoice line caches, including the cost-plus transport and asset activity
        ' lines, are cleared alongside the asset data.
        DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' Conveyor configuration entries for mode and web details are emptied here, not only the
        ' conveyor output caches that follow.
        DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
        DataLayer.ConveyorOutput.CacheItemList.Clear()
        DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        DataLayer.DispatchLoad_List.CacheItemList.Clear()
        DataLayer.DispatchLoadOrder.CacheItemList.Clear()

        ' The order-level caches come next, with both the per-load and the stock-cage validation
        ' views, followed by the asset type lists for orders.
        DataLayer.DispatchOrder.CacheItemList.Clear()
        DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        DataLayer.DispatchOrder_List.CacheItemList.Clear()
        DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
        DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()

        ' Each order's stock location caches, including the layer and stock cage lists, are
        ' emptied before the movement caches that follow.
        DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        DataLayer.Movement_AssetList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Movement_List.CacheItemList.Clear()
        DataLayer.Movement_ReportList.CacheItemList.Clear()
        DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' Pick list items tied to order stock locations sit between the movement group and the
        ' sales order group.
        DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        DataLayer.SalesOrder.CacheItemList.Clear()
        DataLayer.SalesOrder_Add.CacheItemList.Clear()

        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        DataLayer.SalesOrder_Search.CacheItemList.Clear()

        ' Sales order lines form the largest group, spanning check-in, destruction, foreign asset
        ' decision, repatriation, service contract transfer, operative summary and audit trail
        ' views. Each of these is cleared by its own line.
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

        ' Transfer lines and the dispatch pallet stock location caches follow, including the
        ' suggested pallet list and the complete-or-closed pallet list.
        DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_Summary.CacheItemList.Clear()

        ' Stock location movements by handling unit, pick list and stocktake are cleared next.
        DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        DataLayer.StocktakeAsset.CacheItemList.Clear()
        DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        ' The stocktake asset count by stock location is the last cache emptied. Once this line
        ' runs, each listed CacheItemList has had Clear called on it once for that call of the
        ' routine.
        DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

    End Sub


End Class
End Namespace
