Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Title
''' <summary>
''' Holds the cache invalidation that runs after a Title save, including from a failed save.
''' </summary>
Public Class CacheExpiry

	''' <summary>
	''' Clears all cache that could have been impacted by a save.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		
		' Each call empties a list reached through the type name, so the clearing is seen by every
		' caller in the process at once. Nothing here catches exceptions: if one Clear throws,
		' every list after it, including Title at the end, keeps its pre-save entries.
		GALROREN.Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
		
		' The Client single-item cache and its List, OwnerList and SimpleList variants are all
		' cleared, so no view of client data survives the save.
		GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
		
		' All seven ClientInvoice caches go together, from the single invoice through the email,
		' web, search and statement lists.
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		
		' The Contact caches, including the recipient and approval-contact lists, are emptied
		' next.
		GALROREN.Common.Helpers.APSV.DataLayer.Contact.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Contact_List.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
		
		' The recipient lists for ForeignAsset, RepatAsset and SalesOrder are emptied here.
		GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
		
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
		
		' Any further cache whose results a save can change needs its own Clear call in this
		' sequence, or it keeps returning pre-save rows.
		GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
		
		' The Title list itself is cleared too, so a Get right after Save runs usp_GetTitle again.
		GALROREN.Common.Helpers.APSV.DataLayer.Title.CacheItemList.Clear()
		
	End Sub
End Class
End Namespace
