' Empties the in-memory cache lists of the client invoice line and sales order silos held on
' APSV.DataLayer, so that their next reads go back to the database. The refresh API calls it after
' running its procedure; clearing is unconditional and takes no account of which rows the
' procedure touched.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_Refresh
	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()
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
			APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
		End Sub

	End Class
End Namespace
