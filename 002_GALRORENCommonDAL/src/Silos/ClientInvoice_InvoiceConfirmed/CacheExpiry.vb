Namespace Silos.ClientInvoice_InvoiceConfirmed
''' <summary>
''' Clears the cached lists an invoice status change makes stale, the same lists the cancel and
''' sent steps clear. The API calls it in its Finally block, after success and failure alike.
''' </summary>
Public Class CacheExpiry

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
