' Empties a fixed set of shared data-layer caches covering assets, asset storage, invoice lines,
' dispatch movements, sales-order lines and stocktake assets. There are two shared entry points,
' one for saves and one for deletes. Each calls Clear on the CacheItemList of the same 58
' APSV.DataLayer types, in the same order. Neither routine holds state of its own: all the state
' lives in those shared lists, so a call here affects every later reader of them in the process.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetStorage
    ''' <summary>
    ''' The class holds no fields or instances, and both members are Shared and take no arguments,
    ''' so it serves only as a named home for the two clearing routines.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears every listed cache without checking which record changed, so any save drops all
        ''' entries in these lists, not only those for the saved asset. The sequence has no error
        ''' handling, so if one Clear throws, the lists after it keep their entries and the
        ''' exception reaches the caller.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            'Asset Overview tab was not updating after updating Client Specific Details
            APSV.DataLayer.Asset.CacheItemList.Clear()

            ' Each Asset_ variant has its own CacheItemList, so clearing the base Asset list above
            ' does not empty these, and every variant has to be named explicitly.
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

            ' AssetEvent and the AssetStorage lists below follow the Asset group. A data-layer
            ' type that is not named here is never expired by this routine, so a new cached type
            ' must be added by hand to both routines.
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

            ' The invoice-line and dispatch-movement lists are part of the same sweep, so a save
            ' here also drops their cached rows.
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()

            ' The SalesOrderLine block is the largest group. As with Asset, the base list and each
            ' suffixed list are separate and are cleared one at a time.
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

            ' The seven SalesOrderLine_ForeignAsset lists are cleared together, in the same order
            ' as in ExpireDeleteRelatedCache, which keeps the two routines easy to compare line by
            ' line.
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

            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

            ' StocktakeAsset is the last list cleared. When this line returns, every list named
            ' above has had Clear called on it, but a list cleared early in the sweep may already
            ' have been refilled by another reader before the sweep ends.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Runs exactly the same 58 Clear calls as ExpireSaveRelatedCache, in the same order; the
        ''' two routines differ only by name. Adding or removing a cache in one without the other
        ''' makes saves and deletes expire different sets.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' As in the save routine, the base Asset list is cleared first and its suffixed
            ' variants follow one by one.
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

            APSV.DataLayer.AssetEvent.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()

            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()

            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()

            ' The SalesOrderLine group matches the save routine entry for entry, from
            ' SalesOrderLine down to SalesOrderTransferLine_List.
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

            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

            ' This is the last clear in the delete sweep. As with saves, an exception from any
            ' earlier Clear stops the sweep and leaves this list and the other remaining lists
            ' untouched.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
