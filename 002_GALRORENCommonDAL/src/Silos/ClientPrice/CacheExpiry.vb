' Empties the cached read results of ClientPrice and dependent data sets reached through
' APSV.DataLayer, so that later reads go back to the database. API.Save and API.Delete call these
' methods from their Finally blocks, so clearing follows every save or delete attempt. The save
' path clears seven caches. The delete path clears twenty-three, a superset that adds invoice-line
' and sales-order caches.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientPrice
  Public Class CacheExpiry
    ''' <summary>
    ''' Clears the ClientPrice family of caches plus the client invoice-line summary.
    ''' </summary>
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
    ''' Covers every cache the save path clears, so a delete never leaves stale anything that a save
    ''' would have cleared.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_MonthlyFee.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
      APSV.DataLayer.ClientPrice.CacheItemList.Clear()
      APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
      APSV.DataLayer.ClientPrice_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
      APSV.DataLayer.ClientPriceItem_FuturePriceCount.CacheItemList.Clear()
      APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    End Sub
  End Class

End Namespace
