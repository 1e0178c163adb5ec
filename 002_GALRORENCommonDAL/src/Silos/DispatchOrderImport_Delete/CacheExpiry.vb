' Empties the cache lists of fifteen data-layer silos covering asset events, dispatch orders and
' stock locations, so that later reads miss the cache. It holds no state. The API in this folder
' calls it from a Finally block after every run of its procedure, whether the run succeeded or
' failed.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchOrderImport_Delete

    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each Clear empties the whole list, whichever DispatchOrderID was processed.
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_InvalidImport.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_ValidImport.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        End Sub
    End Class

End Namespace
