Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.UndoDispatchApprovalImport_Delete
	''' <summary>
	''' Empties fifteen shared data-layer cache lists, covering asset events, dispatch orders, stock
	''' locations and undo-dispatch-approval import results, one after another in a single call.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Called after every Delete Execute, whether or not it succeeded, so none of these lists
		''' keeps entries cached from before the call.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
            ' The clears run in order with no error handling, so if one Clear throws, the lists
            ' after it stay filled.
            APSV.DataLayer.AssetEvent.CacheItemList.Clear
            ' The base dispatch order cache is cleared together with its four view caches, so none
            ' of them is left holding older entries.
            APSV.DataLayer.DispatchOrder.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
            APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
            APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
            ' Both the invalid and the valid import result lists are cleared.
            APSV.DataLayer.UndoDispatchApproval_InvalidImport.CacheItemList.Clear
            APSV.DataLayer.UndoDispatchApproval_ValidImport.CacheItemList.Clear
        End Sub

	End Class
End Namespace
