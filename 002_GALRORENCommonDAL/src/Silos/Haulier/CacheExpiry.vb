Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.Haulier
    ''' <summary>
    ''' Clears every cache whose rows can show haulier data, including this silo's own list through
    ''' DataLayer.Haulier.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Each call empties whole caches, not just haulier rows. Save and delete clear the same
        ''' sixteen caches, so a new dependent cache must be added to both methods.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Clears run one after another with no error handling, so if any Clear throws, the
            ' caches on later lines keep their entries while the earlier ones are already empty.
            DataLayer.AssetEvent.CacheItemList.Clear()
            DataLayer.DispatchLoad.CacheItemList.Clear()
            DataLayer.DispatchLoad_List.CacheItemList.Clear()
            DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            ' Only this line and the two after it name Haulier; every other cache here belongs to
            ' another DataLayer entry.
            DataLayer.Haulier.CacheItemList.Clear()
            DataLayer.Haulier_ByDispatchLoadTypeID.CacheItemList.Clear()
            DataLayer.Haulier_BySalesOrderLoadTypeID.CacheItemList.Clear()
            DataLayer.SalesOrderLoad.CacheItemList.Clear()
            DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
            DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
            ' Names run in alphabetical order, so this list matches ExpireDeleteRelatedCache line
            ' for line, and a missing entry shows up when the two are compared.
            DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            DataLayer.StockLocation_Summary.CacheItemList.Clear()
        End Sub
        ''' <summary>
        ''' Clears exactly the same sixteen caches in the same order as ExpireSaveRelatedCache, so
        ''' which of the two a caller uses changes nothing about what is emptied.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            DataLayer.AssetEvent.CacheItemList.Clear()
            DataLayer.DispatchLoad.CacheItemList.Clear()
            DataLayer.DispatchLoad_List.CacheItemList.Clear()
            DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            DataLayer.Haulier.CacheItemList.Clear()
            DataLayer.Haulier_ByDispatchLoadTypeID.CacheItemList.Clear()
            DataLayer.Haulier_BySalesOrderLoadTypeID.CacheItemList.Clear()
            DataLayer.SalesOrderLoad.CacheItemList.Clear()
            DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
            DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            ' When the method returns without an exception, Clear has been called once on each of
            ' the sixteen listed caches.
            DataLayer.StockLocation_Summary.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
