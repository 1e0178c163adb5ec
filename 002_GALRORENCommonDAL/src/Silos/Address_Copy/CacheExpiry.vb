' Empties a fixed set of data-layer caches reached through Common.Helpers.APSV.DataLayer, covering
' addresses, assets, clients, invoices, contacts, dispatch, sales orders, sales order lines and
' stock locations. API.Execute in Address_DeleteOrphans calls it from its inner Finally block,
' after detaching the info-message handler and before closing the connection. The caches are
' therefore emptied whether the stored procedure succeeded, raised a SqlException or failed to
' connect. This clearing runs on web and non-web alike, unlike the DBWebCacheExpiry signal, which
' Execute sends only when not on web. Whole lists are emptied rather than just the entries for
' affected IDs.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Address_Copy

    ''' <summary>
    ''' Holds no state; its single shared routine can be called without creating an instance.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Each line is an independent Clear with no error handling, so an exception from one stops
        ''' the remaining lists from being cleared and passes up to the caller.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            '.................................................................................
            'clear all process related cache (because the stored procedure impacted data on these tables for SOME procedures, but not all - we have no option but to expire all of them)
            'note: it is still useful cache expiry for some silos (ie use cache build within an edit silo where it handles cache expiry) - so this applies only to procedures which are NOT within edit silos but currently need to expire cache items for them only when process changes occur
            Common.Helpers.APSV.DataLayer.Address.CacheItemList.Clear()
            ' The keyed address lookups are cleared along with the base Address list, so no
            ' address view keyed by dispatch or sales order survives the base list being emptied.
            Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
            ' Entries are kept in alphabetical order by data-layer name, which makes a new entry
            ' easy to place and a duplicate easy to spot.
            Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' Client lists are cleared in full, including the owner and simple variants, even
            ' though the orphan delete is address-driven.
            Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            ' Invoice and statement web lists are emptied too, so web-facing invoice views also
            ' reload on their next request.
            Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            ' Contact recipient lists are cleared alongside the plain contact lists because they
            ' are held in separate caches of their own.
            Common.Helpers.APSV.DataLayer.Contact.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Contact_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
            ' Dispatch load and dispatch order caches follow; DispatchOrder_ByDispatchLoadID is a
            ' separate list and needs its own Clear.
            Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
            ' Sales order caches include SalesOrder_Add and SalesOrder_Report, so add and report
            ' views are dropped as well as the lists.
            Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' Sales order line caches form the largest group; each editor, audit trail and
            ' operative list is held separately and must be listed individually.
            Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' Stock location pallet, item and summary caches close the list.
            Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            ' A data-layer cache that is not listed here is not emptied by this routine, so any
            ' new cache built over these tables needs its own line.
            Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
