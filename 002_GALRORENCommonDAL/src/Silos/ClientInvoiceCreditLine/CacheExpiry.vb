Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceCreditLine
''' <summary>
''' Cache expiry methods for ClientInvoiceCreditLine
''' </summary>
Public Class CacheExpiry

	''' <summary>
	''' Rubbish the associated caches. An update/insert procedure may create new repsites and thus will invalidate the respective get procedures not matter what args was used
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' Clears every cached list in these twelve silos, whatever parameters they were loaded
		' with, so the next Get on each one reloads from the database.
		With GALROREN.Common.Helpers.APSV.DataLayer
			.ClientInvoice.CacheItemList.Clear()
			.ClientInvoice_EmailList.CacheItemList.Clear()
			.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
			.ClientInvoice_List.CacheItemList.Clear()
			.ClientInvoice_Search.CacheItemList.Clear()
			.ClientInvoice_StatementWebList.CacheItemList.Clear()
			.ClientInvoice_Web.CacheItemList.Clear()
			.ClientInvoiceCreditLine.CacheItemList.Clear()
			.ClientInvoiceCreditLine_List.CacheItemList.Clear()
			.ClientInvoiceQuery.CacheItemList.Clear()
			.ClientInvoiceQuery_List.CacheItemList.Clear()
			.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
		End With

	End Sub

	''' <summary>
	''' Rubbish the associated caches, used by the delete method
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		' Clears the same twelve caches as ExpireSaveRelatedCache. A silo added to one list is not
		' cleared by the other.
		With GALROREN.Common.Helpers.APSV.DataLayer
			.ClientInvoice.CacheItemList.Clear()
			.ClientInvoice_EmailList.CacheItemList.Clear()
			.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
			.ClientInvoice_List.CacheItemList.Clear()
			.ClientInvoice_Search.CacheItemList.Clear()
			.ClientInvoice_StatementWebList.CacheItemList.Clear()
			.ClientInvoice_Web.CacheItemList.Clear()
			.ClientInvoiceCreditLine.CacheItemList.Clear()
			.ClientInvoiceCreditLine_List.CacheItemList.Clear()
			.ClientInvoiceQuery.CacheItemList.Clear()
			.ClientInvoiceQuery_List.CacheItemList.Clear()
			.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
		End With
	End Sub

End Class
End Namespace
