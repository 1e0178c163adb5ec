' Empties the result caches held by the data layer objects for client invoices and sales orders,
' so later reads go back to the database instead of returning rows cached earlier. The class keeps
' no state of its own: one shared method clears the shared collections directly, one after another
' in a fixed order.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoice_AddSeparate
    Public Class CacheExpiry

        ''' <summary>
        ''' Needs no instance and takes no arguments; clearing a list that is already empty leaves
        ''' it empty, so repeated calls do no harm.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Invoice header views are cleared first, including the email, web, search and
            ' statement lists.
            APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            ' Credit and debit line views, with their list forms, are cleared next.
            APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
            ' The line views here include the per-charge-type ones (asset activity, asset storage,
            ' cost plus transport, monthly fee, pallet storage, tonne destroyed), which
            ' Silos.ClientInvoice_CalcTotals.CacheExpiry does not clear.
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
            APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
            ' All four summary line views are cleared, including the pending and simple lists.
            APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
            ' Sales order views are cleared along with the invoice ones, ending with the search
            ' view.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
