' Empties the cache item lists of the client invoice and sales order data objects in one call, so
' results cached before a change are not served afterwards. The Get methods search a CacheItemList
' before going to the database and add each fresh result to it. Emptying these lists therefore
' makes their next Get calls requery. The method needs no state of its own and only reaches the
' data objects through APSV.DataLayer.
Imports GALROREN.Common.DAL.Helpers.Extensions
Imports GALROREN.Common.Helpers

Namespace Framework

Public Class CacheExpiry

	''' <summary>
	''' Shared and without arguments, it clears every listed cache on every call, whatever data the
	''' caller changed, so a caller cannot limit the expiry to one invoice or order.
	''' </summary>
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
		APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
		APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
		' Sales order caches are dropped with the invoice ones because the same call covers both
		' groups.
		APSV.DataLayer.SalesOrder.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
		APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()


	End Sub

End Class

End Namespace
