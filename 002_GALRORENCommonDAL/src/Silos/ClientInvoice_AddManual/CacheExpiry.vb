' Clears the data layer's cached lists for client invoices, their lines, credit and debit lines,
' files, queries, summary lines and sales orders, discarding entries cached before a manual
' invoice was added. It is called from the Finally block of the manual-add Execute, so it runs
' whether or not the procedure succeeded. This set is narrower than the AddInvoiceGroup routine's,
' which also clears the per-type line lists and the pending and simple summary-line lists.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoice_AddManual
Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()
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
    APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
  End Sub

End Class
End Namespace
