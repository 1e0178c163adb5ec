' Drops the cached entries of the client invoice, invoice line, credit and debit line, invoice
' query, summary line and sales order silos once an invoice cancellation has run. Data read before
' the status change is then not served again from memory.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoice_InvoiceCancelled


    Public Class CacheExpiry

        ''' <summary>
        ''' Called from the Finally of the InvoiceCancelled Execute, so it also runs after a failed
        ''' run; the CacheItemList of each listed silo is cleared in turn.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
