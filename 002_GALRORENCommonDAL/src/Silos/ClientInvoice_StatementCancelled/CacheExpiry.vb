' Empties the cached item lists of the client invoice, invoice line, credit line, debit line,
' file, query, summary line and sales order data-layer entries. The statement-cancelled Execute
' calls it in its Finally block, so it runs after each attempt at that procedure, successful or
' not.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoice_StatementCancelled
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
        ' Only the lists named here are cleared by this call; a cache left off this list keeps its
        ' items after a statement is cancelled.
        APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
        ' Sales order caches are cleared alongside the invoice ones, in the same single pass.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    End Sub
End Class
End Namespace
