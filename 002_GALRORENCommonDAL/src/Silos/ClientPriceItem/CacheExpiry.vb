' Clears whole cached result lists for price-related data sets so that their next Get reads from
' the database again. The save path clears seven lists and the delete path clears three.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientPriceItem
    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
            APSV.DataLayer.ClientPrice.CacheItemList.Clear()
            APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientPrice_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceItem_FuturePriceCount.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Each Clear empties its entire list, not just the entries for the affected row.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceItem_FuturePriceCount.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
