' Empties the in-memory cache lists of many data silos in one shared call, so the next read of any
' of them cannot be served from results cached earlier. The class keeps no state of its own. It
' reaches each silo's CacheItemList through APSV.DataLayer and clears them one after another. In
' the ApprovalMethod Get in this folder, an empty list means no cached entry is found, so the
' stored procedure is queried again. Nothing here deletes data; the caller runs the delete as a
' separate step.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Address_DeleteOrphans
''' <summary>
''' Has only a shared method, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry


    ''' <summary>
    ''' Expire cache that is related to processes, e.g. Check In.
    ''' </summary>
    ''' <remarks>added because you cannot delete an address until the cache is cleared out. After this, then run usp_Address_DeleteOrphans</remarks>
    Public Shared Sub ExpireProcessRelatedCache()
        ' The three Address lists, including those keyed by dispatch order and sales order ID, are
        ' cleared first, and the remaining silos follow grouped by name.
        APSV.DataLayer.Address.CacheItemList.Clear()
        APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
        ' Asset search and event caches are cleared next.
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        ' Client lists come before the invoice and contact groups.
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
        ' Contact lists, including the recipient and approval contact lists, are cleared here.
        APSV.DataLayer.Contact.CacheItemList.Clear()
        APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_List.CacheItemList.Clear()
        APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
        ' Dispatch load and dispatch order caches form the next group.
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        ' Foreign and repatriated asset recipient and decision caches are cleared here.
        APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
        ' Sales order caches include the add, report, search and recipient lists.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Sales order line caches make up the largest group, covering the editor, destruction,
        ' processing, summary and transfer lists.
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
        ' Stock location pallet, item and summary caches end the sequence. Each Clear is a
        ' separate step, so another thread reading during this call may find some lists already
        ' empty and others still filled. The ApprovalMethod silo is not in this list, so its cache
        ' keeps its entries.
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
    End Sub


End Class
End Namespace
