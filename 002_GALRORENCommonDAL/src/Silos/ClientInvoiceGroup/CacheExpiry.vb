' Clears the cached result lists of the client, client invoice, invoice group, invoice line, repat
' asset decision and sales order data so that later reads go back to the database. There are two
' entry points, one to call after a save and one after a delete. At present both clear the same
' twenty-two caches, so either can be changed without affecting the other. Nothing is reloaded
' here; each cache is refilled lazily the next time its own read method is called.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceGroup
Public Class CacheExpiry
	''' <summary>
	''' Call after any invoice group save: groups appear in client, invoice and sales order
	''' listings, so all of those cached lists are cleared together rather than just the group
	''' cache.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		APSV.DataLayer.Client.CacheItemList.Clear()
		APSV.DataLayer.Client_List.CacheItemList.Clear()
		APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
		APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
		APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()

	End Sub
	''' <summary>
	''' Call after an invoice group delete; kept separate from the save path so the delete's cache
	''' set can diverge, though it currently clears exactly the same lists.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		APSV.DataLayer.Client.CacheItemList.Clear()
		APSV.DataLayer.Client_List.CacheItemList.Clear()
		APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
		APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
		APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()

	End Sub
End Class
End Namespace
