' Empties a fixed set of cached query lists: each line hands one data-layer type's CacheItemList
' to the shared Extensions.Clear helper. There is no loop, filter or discovery step, so the set
' cleared is exactly the set of lines written in the method, nothing more. The method keeps no
' state of its own and needs no earlier call or setup; it reaches every list through its type
' name. The calls run top to bottom with no error handling, so an exception from any one Clear
' call ends the method and leaves every later list in this sequence untouched.
Namespace Silos.SalesOrder_SalesOrderLoadID
''' <summary>
''' Holds a single Shared method and no fields or constructor logic, so callers use it through the
''' type name and never need an instance; the namespace it sits in does not limit which lists it
''' reaches, as the many Asset, ClientInvoice and StockLocation entries below show.
''' </summary>
Public Class CacheExpiry

  'Custom ExpireSaveRelatedCache code
  Public Shared Sub ExpireSaveRelatedCache()

    'remove all cache entries that are
    '  queries
    '  rely on the sales order or sales order load
    '  could have been affected by changes to asset, dispatch load, stock layer, etc
    '  :minefield: for other silos can't make changes on one without impacting others

    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList)
    ' From here to Asset_WebList every entry is a separate Asset_ query type with its own
    ' CacheItemList, so clearing the base Asset list does nothing to the editor, export, search,
    ' stock cage, stocktake or web variants; each needs its own line. Every call spells out the
    ' full GALROREN.Common.Helpers.APSV.DataLayer path, so renaming that namespace or the
    ' Extensions helper means changing every line here.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList)
    ' Asset_StockTakeSearch and Asset_StocktakeSimpleSearch differ in the case of one letter; both
    ' are listed, and a new stocktake search variant needs its own line whichever spelling it
    ' uses.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList)
    ' AssetCheckIn and the other Asset-prefixed types follow the whole Asset_ block because this
    ' list puts an underscore ahead of a letter; keeping to that order lets a maintainer check
    ' quickly whether a new query type already has a line before adding one.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList)
    ' AssetModel_, AssetType_ and ConsignmentClient_ entries, and several SalesOrderLine_ entries
    ' further down, share the ForeignAssetDecisionInProgress and RepatAssetDecisionInProgress
    ' suffixes; when one of these query types is added or dropped, look for its siblings elsewhere
    ' in the list as well.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList)
    ' The four AssetPreCheckInItem views (export, full, search, summary) each keep their own list,
    ' so all four lines are needed; clearing the full list here does not reach the summary one.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList)
    ' AssetServiceFile and AssetServiceItem are cleared as whole lists along with
    ' AssetServiceItem_List; a list form and its single-item form are separate types and each has
    ' its own line.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList)
    ' Summary and report forms of asset storage are distinct types:
    ' AssetStorage_Summary_ReportList and AssetStorage_SummaryList sit side by side, and dropping
    ' either leaves its own list untouched even when the other is cleared.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList)
    ' This AssetType pair matches the AssetModel pair above and the ConsignmentClient entry below
    ' by suffix; keep the three families in step when any one of them changes.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList)
    ' Invoice lists are cleared in full as well, even though the namespace names sales orders; the
    ' method takes no ID, so there is no way to clear only the entries for the invoices of one
    ' order.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList)
    ' The ClientInvoiceLine family runs to ClientInvoiceLine_ReportList; export, report and
    ' per-activity forms each need their own line.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList)
    ' ClientInvoiceSummaryLine_PendingList sorts after the ClientInvoiceLine block by name alone;
    ' search on the ClientInvoice prefix, not ClientInvoiceLine, to find every invoice-related
    ' line.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList)
    ' ClientSIMIMEI sits here, while SIMIMEI_RecoveryList, which shares the SIMIMEI part of its
    ' name, sorts much later near ServiceContract; check both places when changing either.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList)
    ' All three DestructionCertificate lists (asset list, list and web list) are cleared together;
    ' a web variant needs its own line beside its plain counterpart.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList)
    ' The dispatch load, dispatch order and dispatch-order stock location lists from here on are
    ' each emptied whole; with no parameter to narrow them, every caller pays for a full clear of
    ' each, whatever it saved.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList)
    ' The four DispatchOrderStockLocation lists follow the DispatchOrder_ entries because the
    ' underscore sorts first; the layer and stock cage forms are separate types and are listed
    ' separately.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList)
    ' The Movement lists include paired plain and web forms (CheckInMovedFromConveyorList and its
    ' WebList, DispatchOrderProcessedList and its WebList); both halves of each pair are listed,
    ' and a new web form of a Movement query needs a line of its own.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList)
    ' PickListItem_DispatchOrderStockLocation is listed apart from the DispatchOrderStockLocation
    ' block because of its prefix; search by the suffix too when looking for everything tied to
    ' dispatch order stock locations.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList)
    ' RepatAssetAction_ValidImport has a counterpart by name, UndoRepatAssetAction_ValidImport,
    ' which sorts to the very last line; keep the two in step.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList)
    ' The SalesOrder block covers the base type, SalesOrder_Add and the list, search, report and
    ' recipient forms; each one, SalesOrder_Add included, keeps its own list and must have a line
    ' here.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList)
    ' The SalesOrderLine block is the largest, running to SalesOrderLine_WebAuditTrail; report
    ' lists (suffix _ReportList) and working lists are mixed by name order, so decide where a new
    ' entry goes by its name, not by its kind.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList)
    ' The ByAssetID, ByDispatchLoadID and ByDispatchOrderID forms are separate types and are each
    ' emptied in full; none of them is narrowed to the ID in its name.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList)
    ' The destruction-related line lists (destroyed, approval, approved and plain destruction
    ' lists) are separate types, and each one needs its own line.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList)
    ' SalesOrderLine_UndoDispatchApprovalList, further down, pairs with this dispatch approval
    ' list by name; when either is added or dropped, check the other.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList)
    ' Each warranty category (in, non, out and unknown) has its own failed-asset report list, so
    ' all four lines are needed; leaving one out leaves that category's list untouched.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList)
    ' The ForeignAsset family of line lists runs through to the pending summary list; list and
    ' summary forms are separate types, so the summary list needs its own line alongside the plain
    ' one.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList)
    ' These service-contract checks on sales order lines are cleared here as well as the
    ' ServiceContract types further down; the two groups are listed apart and both need updating
    ' when service contract queries change.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList)
    ' The operative lists include separate subtotal and total summary types; both are listed, so a
    ' new summary level would need another line.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList)
    ' The Processing lists run to SalesOrderLine_ProcessingSummaryList and mix photo, destruction,
    ' foreign-asset, search and stocktake forms; each is its own type with its own list.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList)
    ' The Repat family runs to SalesOrderLine_RepatSummaryList, interleaved with
    ' Repatriated_ReportList and RepatriationTransferList by name order; search for the shared
    ' Repat stem to find every member before changing the family.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList)
    ' SalesOrderLine_ServiceContractID and the transfer list sit apart from the service-contract
    ' check lists above only because of name order.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList)
    ' SalesOrderLine_StockLayerStockLocationEditor is listed here by its prefix, not among the
    ' StockLocation entries further down; a stock-location search by suffix finds it.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList)
    ' SalesOrderLineFile follows all the SalesOrderLine_ entries because the underscore sorts
    ' first, not because it is handled differently.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList)
    ' The three SalesOrderLoad lists are emptied whole, with no load ID passed in, so every cached
    ' load query is dropped, not just the one for the load that changed.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList)
    ' SalesOrderTransferLine_List is cleared along with the sales order line transfer list above;
    ' both are listed separately.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList)
    ' The four ServiceContract lists, including ServiceContract_BySalesOrderID, are emptied whole;
    ' the ID in that name does not narrow the clear.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList)
    ' SIMIMEI_RecoveryList is the partner by name of ClientSIMIMEI near the invoice entries; the
    ' upper-case stem places it after ServiceContract in this ordering.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList)
    ' The StockLocation block runs to StockLocation_Validate and covers delivery pallets, dispatch
    ' layers, dispatch pallets, handling units, items, stock cages and stock layers; each plain,
    ' simple, list and single form is its own type with its own line.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList)
    ' The three Suggested lists (dispatch pallet, stock cage by asset ID, stock cage check-in) are
    ' emptied whole, with no asset or location key passed.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList)
    ' The Stocktake block covers assets, their audit and stocktake stock locations with their
    ' pallet, cage and count forms; these sort after StockLocation because this ordering ignores
    ' the case of "t".
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList)
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList)
    ' This is the last call; once it returns the method ends without reporting how many lists were
    ' cleared, so callers cannot tell from the result whether any list held entries.
    GALROREN.Common.DAL.Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList)

  End Sub

End Class
End Namespace
