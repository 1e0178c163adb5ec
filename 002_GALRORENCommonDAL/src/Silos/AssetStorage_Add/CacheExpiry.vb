Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Namespace Silos.AssetStorage_Add
''' <summary>
''' Drops cached lists that storage processing can make stale.
''' </summary>
Public Class CacheExpiry

#Region "Expire"

  ''' <summary>
  ''' Every list built from assets, asset storage, sales order lines, invoice lines, dispatch
  ''' movements, transfers or stocktake assets is emptied in full. The clear does not depend on
  ''' which sales order line changed. Execute calls this from its Finally, so it runs after failed
  ''' calls too. A new cached list over any of these tables must be added here. Otherwise it keeps
  ''' serving rows from before the storage change.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    ' Each clear is a plain call with no guard of its own, so an exception from any one of them
    ' ends the sub there and leaves every list below it still holding rows from before the change.
    ' The calls run in alphabetical order of type name, which makes a missing or duplicated type
    ' easy to spot when checking this block against the cached types.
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
    ' The event lists are emptied together with the asset lists, so a page that joins an asset to
    ' its events cannot get a fresh asset next to stale events.
    APSV.DataLayer.AssetEvent.CacheItemList.Clear()
    ' All five storage lists are dropped, the summary and report forms as well as the plain rows.
    ' A report read straight after processing is therefore rebuilt from the database, not served
    ' from the cache.
    APSV.DataLayer.AssetStorage.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
    APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
    ' The invoice line lists come next, the asset activity list and the report list. Each is
    ' emptied whole, like the others here, since nothing in this sub can pick out which of their
    ' rows are affected.
    APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
    APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
    ' The sales order line block is the largest part of the sub. Its lists are keyed by line,
    ' asset, dispatch load or dispatch order, and each is emptied outright, because the sub takes
    ' no argument that could narrow the clear to a single line, asset or order.
    APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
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
    APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    ' The transfer list and the stocktake list close the set, and nothing runs after the last
    ' clear. A list added below them still runs inside the same Finally path as every other clear
    ' here.
    APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
    APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
  End Sub
#End Region

End Class
End Namespace
