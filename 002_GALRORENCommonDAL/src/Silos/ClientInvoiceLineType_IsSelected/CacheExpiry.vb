' Empties the CacheItemList of a fixed set of silos reached through the shared APSV.DataLayer, so
' their next request queries the database again. ExpireProcessRelatedCache is called from the
' Finally block of this silo's Execute, after every call whatever its outcome. The list covers
' client, client invoice, invoice line, invoice summary line, client price, repat asset decision
' and sales order silos.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceLineType_IsSelected
  Public Class CacheExpiry

    ''' <summary>
    ''' Any further silo whose cached data depends on this update must get its own Clear call here,
    ''' or it will keep serving cached results until they expire.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      'caches expired after save
      GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_MonthlyFee.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
      ' Includes this module's own grid list, so the next ClientInvoiceLineType_GridList Get runs
      ' its procedure again instead of serving a cached table.
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
