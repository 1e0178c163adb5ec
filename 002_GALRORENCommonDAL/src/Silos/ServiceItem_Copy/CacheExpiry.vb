' Clears the in-memory caches of the data-layer silos whose results can change when service items
' are copied, so the next Get on any of them goes back to the database. It is called from the
' Finally block of the copy API, so the clearing happens whether the procedure succeeded or
' failed, and every listed silo is cleared on each call, not just those actually touched.
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceItem_Copy

	Public Class CacheExpiry

		Public Shared Sub ExpireProcessRelatedCache()

			APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
			APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
			APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
			APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
			APSV.DataLayer.ServiceItem.CacheItemList.Clear()
			APSV.DataLayer.ServiceItem_List.CacheItemList.Clear()
			APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
			APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
			APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
