' Empties the static CacheItemList of a fixed set of APSV.DataLayer types so that no cached
' entries from before a save or delete remain in them afterwards. The class holds no state of its
' own; both shared methods act only on each data-layer type's CacheItemList, which every caller in
' the process shares. ExpireSaveRelatedCache and ExpireDeleteRelatedCache clear the same
' sixty-eight lists in the same order, so either call leaves the caches in the same state. No call
' order is needed between them, and calling either twice leaves the lists just as empty as calling
' it once.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Address
''' <summary>
''' Only shared members are declared, so callers use CacheExpiry.ExpireSaveRelatedCache or
''' CacheExpiry.ExpireDeleteRelatedCache directly without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clear any cache that this or any calling silos related cache that needs to be cleared after a save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' ALL items from DAL.Address.CacheItemList that need a flush in the DAL after a save.
        APSV.DataLayer.Address.CacheItemList.Clear()
        ' Clears run in alphabetical order by type name, and no step reads another list, so the
        ' order carries no dependency; nothing catches exceptions, though, so if one Clear throws,
        ' every list after it in the sequence keeps its entries.
        APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
        ' Five asset caches come next, from dispatch order processing through the stock-take
        ' searches to AssetEvent, bringing the running total to eight lists.
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        ' The single Client cache and its three list variants are emptied together, so after this
        ' step none of the four holds items.
        APSV.DataLayer.Client.CacheItemList.Clear()
        APSV.DataLayer.Client_List.CacheItemList.Clear()
        APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
        APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
        ' All seven ClientInvoice caches are cleared as a group, including the web, email and
        ' statement lists.
        APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        ' Six Contact caches follow, from the single contact cache to the invoice recipient and
        ' statement approval lists.
        APSV.DataLayer.Contact.CacheItemList.Clear()
        APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_List.CacheItemList.Clear()
        APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
        ' The dispatch load list and five dispatch order caches, six in all, including the lookup
        ' by dispatch load.
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        ' Five foreign-asset and repatriation caches, covering the recipient lists and the
        ' repatriation decision cache.
        APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
        ' Eight SalesOrder caches, SalesOrder_Add among them, are emptied in this run.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Seventeen SalesOrderLine caches make up the largest group; with the eight SalesOrder
        ' ones they account for twenty-five of the sixty-eight clears.
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' Seven StockLocation caches close the sequence; once the last is emptied, all sixty-eight
        ' lists cleared by this method hold no items.
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        ' The method returns nothing and checks nothing, so a caller cannot tell from the call
        ' whether any of these lists held items beforehand.
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Clear any cache that this or any calling silos related cache that needs to be cleared after a delete.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' The same sixty-eight clears as ExpireSaveRelatedCache, in the same order; a type added
        ' to only one of the two methods is still cleared by that one but left populated by the
        ' other.
        APSV.DataLayer.Address.CacheItemList.Clear()
        APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        ' As in the save path, the four Client caches are cleared one after another, so they are
        ' emptied together.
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
        ' The six Contact caches follow the seven ClientInvoice ones, just as in the save path.
        APSV.DataLayer.Contact.CacheItemList.Clear()
        APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_List.CacheItemList.Clear()
        APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        ' DispatchOrder and its four variant caches come straight after the dispatch load list.
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
        ' The SalesOrder and SalesOrderLine groups, twenty-five caches in all, start here.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' The StockLocation group is again last; with no exception handling, a failure anywhere
        ' earlier leaves these seven untouched.
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        ' After this final clear, every list named in the method is empty until it is filled
        ' again.
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

    End Sub

End Class
End Namespace
