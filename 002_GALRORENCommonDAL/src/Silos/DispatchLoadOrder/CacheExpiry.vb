Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchLoadOrder
    ''' <summary>
    ''' Both subs clear the same seventeen caches, emptying whole lists rather than single entries.
    ''' Every listed silo reloads from the database on its next Get. The caches cleared belong to
    ''' the APSV.DataLayer instances, not to whichever API instance called in, so another API object
    ''' keeps its own cache. Save and Delete call these from Finally, so clearing also follows
    ''' failed operations. It happens before the connection is closed. Any silo whose results depend
    ''' on dispatch load orders must be added to both subs to stay consistent, because they are
    ''' maintained as separate lists. The DispatchLoadOrder cache itself is included, so its own
    ''' stale reads are dropped as well.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Expire the cache for all requests related to Save action for this silo
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()


            ' AssetEvent Cache
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' DispatchLoad Cache
            APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
            ' DispatchLoad_List Cache
            APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            ' DispatchLoad_SimpleList Cache
            APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            ' DispatchLoadOrder Cache
            APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
            ' DispatchOrder Cache
            APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            ' DispatchOrder_ByDispatchLoadID Cache
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            ' DispatchOrder_DispatchList Cache
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            ' DispatchOrder_List Cache
            APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            ' DispatchOrder_SimpleList Cache
            APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            ' StockLocation_DispatchPallet Cache
            APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            ' StockLocation_DispatchPalletIsCompleteOrClosedList Cache
            APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            ' StockLocation_DispatchPalletLabel Cache
            APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            ' StockLocation_DispatchPalletList Cache
            APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            ' StockLocation_ItemList Cache
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            ' StockLocation_ItemReportList Cache
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            ' StockLocation_Summary Cache
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Expire the cache for all requests related to Delete action for this silo
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()


            ' AssetEvent Cache
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' DispatchLoad Cache
            APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
            ' DispatchLoad_List Cache
            APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            ' DispatchLoad_SimpleList Cache
            APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            ' DispatchLoadOrder Cache
            APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
            ' DispatchOrder Cache
            APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            ' DispatchOrder_ByDispatchLoadID Cache
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            ' DispatchOrder_DispatchList Cache
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            ' DispatchOrder_List Cache
            APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            ' DispatchOrder_SimpleList Cache
            APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            ' StockLocation_DispatchPallet Cache
            APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            ' StockLocation_DispatchPalletIsCompleteOrClosedList Cache
            APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            ' StockLocation_DispatchPalletLabel Cache
            APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            ' StockLocation_DispatchPalletList Cache
            APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            ' StockLocation_ItemList Cache
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            ' StockLocation_ItemReportList Cache
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            ' StockLocation_Summary Cache
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

        End Sub


    End Class

End Namespace
