Namespace Silos.ClientInvoiceQuery
  ''' <summary>
  ''' Holds only Shared methods and no state of its own, so callers use the class name directly and
  ''' nothing here needs creating or disposing. The two methods clear separate, fixed lists. The
  ''' save path clears 190 cache lists and the delete path clears 11.
  ''' </summary>
  Public Class CacheExpiry

#Region "Public Functions"

    ''' <summary>
    ''' Call this after a client invoice query is saved. It clears 190 lists covering assets,
    ''' invoices, pricing, sales orders, stock locations, users, security and configuration. No key
    ''' or ID is passed, so each list is handed to Clear whole rather than narrowed to the saved
    ''' query. The calls run in the order written, with no Try block. If any Clear throws, every
    ''' list below it keeps its current state and the exception reaches the caller.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' The entries from here down to VATRate are in alphabetical order by type name. Keeping that
      ' order makes a duplicate or a missing type easier to spot in a list this long.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList)
      ' Every Asset_ variant is placed ahead of AssetCheckIn, so this list sorts an underscore
      ' before any letter that follows the same prefix. Use that rule when inserting a name, or
      ' the order stops being a reliable way to spot a duplicate or a gap.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList)
      ' Each call names its type directly. Renaming or removing one of these types therefore stops
      ' this file from building until its call is changed. A type added elsewhere is not picked up
      ' here; it needs a call of its own.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList)
      ' Asset_MissingStockLocationID sits with the asset entries, not in the stock location group
      ' further down, because position follows the type name's prefix alone. Search by the full
      ' name, not by subject, when checking whether a type is already listed.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList)
      ' Asset_StockTakeSearch and Asset_StocktakeSimpleSearch differ in the case of the T. A
      ' case-sensitive search for one spelling misses the other. The Stocktake group near the end
      ' of the alphabetical run uses the lower-case spelling.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList)
      ' Asset_Web and Asset_WebList are distinct types, each named in its own call. Dropping
      ' either call leaves that type's list out of this method even though the other is still
      ' cleared.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList)
      ' AssetCheckIn comes before AssetCheckIn_List. This follows the pattern used throughout: the
      ' bare type name first, then its underscore variants in order.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetMatchType.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList)
      ' AssetStorage appears only through its three underscore variants, two of them report lists.
      ' There is no call for a bare AssetStorage type in this method.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList)
      ' This is the only ClientAsset entry. It closes the block of asset-prefixed names that opens
      ' the method: 31 calls from Asset down to here.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList)
      ' Client invoice header, web and search lists. The seven ClientInvoice entries here are also
      ' cleared by ExpireDeleteRelatedCache. So are ClientInvoiceQuery, ClientInvoiceQuery_List
      ' and FileRef_OrphanList. Keep both methods in step when renaming or removing one of these
      ' types.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList)
      ' From ClientInvoiceCreditLine down to ClientInvoiceLineType_GridList, every entry is
      ' cleared on save only. Deleting a query leaves these lists in whatever state they hold.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList)
      ' ClientInvoiceFile is cleared here on save only. The delete path clears
      ' ClientInvoiceQueryFile instead. The two names are easy to confuse when editing either
      ' method.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList)
      ' Five ClientInvoiceLine entries are followed by ClientInvoiceLineType_GridList. The longer
      ' name sorts after every ClientInvoiceLine_ name because the underscore comes before the T
      ' of Type.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList)
      ' These are the silo's own two lists. Both methods clear them.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList)
      ' ClientInvoiceQueryFile is cleared only on delete. Under the order used here it would sort
      ' between ClientInvoiceQuery_List and ClientInvoiceSummaryLine, which is where to look for
      ' it in this method.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList)
      ' The ClientInvoiceSummaryLine entries are save-only, like the credit, debit and line
      ' entries above.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList)
      ' ClientPrice_List precedes ClientPriceItem and ClientPriceReview_FullList by the same
      ' underscore rule that puts Asset_ names before AssetCheckIn.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceItem.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_FullList.CacheItemList)
      ' Config_ConveyorMode and Config_ConveyorWebDetails fall in the alphabetical run. Config and
      ' Config_UpdateScript sit in the configuration group at the end. Any search for Config
      ' entries has to check both places.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList)
      ' Recipient lists also exist for foreign assets, sales orders and repat assets further down.
      ' Each is its own type and has its own call, so clearing this one has no bearing on those.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList)
      ' Conveyor-named types are spread by prefix across this list: the Config_Conveyor pair,
      ' these three, the Movement_CheckInMovedFromConveyor pair and SalesOrderLine_ConveyorList.
      ' Searching for Conveyor finds them all, but searching by prefix does not.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ConveyorAsset.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLane.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLane_List.CacheItemList)
      ' DBUser_SimpleList sits in the alphabetical run. The other DBUser entries are in the user
      ' group near the end. DBUser_SimpleList is not repeated there, so each of these DBUser lists
      ' has exactly one call in this method.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList)
      ' This is the only DispatchOrder entry. Other dispatch-related lists are named under Asset_,
      ' Movement_, StockLocation_ and SalesOrderLine_. A text search for Dispatch finds them where
      ' a prefix search would not.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList)
      ' This is one of the entries shared with the delete path.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList)
      ' The two ForeignAsset recipient lists share their suffixes with
      ' SalesOrder_ConsignmentRecipientList and SalesOrder_OriginatorRecipientList below. The two
      ' pairs are separate types and sit apart because their prefixes differ.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList)
      ' InvoiceLineType lists sort under I, apart from ClientInvoiceLineType_GridList, which sorts
      ' under C in the client invoice block.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.InvoiceLineType_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList)
      ' Location is a bare type placed by its own name. It is not part of the StockLocation group
      ' further down.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.CacheItemList)
      ' The Movement entries come in pairs, a list and its WebList counterpart, and each pair sits
      ' side by side. When adding a Web variant of an existing list, put it next to its partner as
      ' these are.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.MovementType_SimpleList.CacheItemList)
      ' PickList precedes PickList_List, the usual bare-name-then-variant order.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList)
      ' RepatAsset_SuggestedOwnerRecipientList comes before RepatAssetAllOwner_RecipientList
      ' because of the underscore after RepatAsset. Repat lists for sales order lines appear again
      ' under the SalesOrderLine_ prefix.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetStatus.CacheItemList)
      ' Sales order, sales order line and sales order load lists start here and run down to
      ' SalesOrderType.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList)
      ' The two SalesOrder recipient lists are separated by SalesOrder_List only because C, L and
      ' O sort in that order.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList)
      ' SalesOrder_SalesOrderLoadList sorts under SalesOrder_. The three SalesOrderLoad entries
      ' further down sort under their own prefix, so load-related lists sit in two places.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList)
      ' The SalesOrderLine entries take 48 consecutive calls, ending at
      ' SalesOrderLine_WebAuditTrail. This is the largest single-prefix block of the 190.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList)
      ' The three By lookups differ only in the name after By. Each is a distinct type with its
      ' own call.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList)
      ' SalesOrderLine_DestructionApprovalList and SalesOrderLine_DispatchApprovalList are
      ' separate from SalesOrderLine_UndoDispatchApprovalList, which sorts under U much further
      ' down.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList)
      ' Seven ForeignAsset lists for sales order lines run from here. They sort by the text after
      ' SalesOrderLine_, so they stay together.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList)
      ' The repat lists for sales order lines run from here through
      ' SalesOrderLine_RepatriationTransferList. SalesOrderLine_RepatAllOwnerEmailList sorts first
      ' because the A of All comes before the s of Asset.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList)
      ' Three SalesOrderLoad entries follow the SalesOrderLine block. Load precedes Status,
      ' TransferLine and Type in the run that ends at SalesOrderType.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderStatus.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.CacheItemList)
      ' ServiceType and ServiceType_All follow the sales order block. They are the last entries
      ' before the stock location group.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceType.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ServiceType_All.CacheItemList)
      ' Stock location lists, including stock cage and handling unit lookups.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList)
      ' The stock location group holds 14 calls. It starts with StockLocation_CheckInArea, which
      ' carries an earlier comment, and ends at StockLocation_Summary.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList)
      ' The StockCage lists here are distinct from Asset_StockCageList and
      ' DispatchOrder_StockCageValidate, which are placed by their own prefixes earlier in the
      ' run.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList)
      ' Three Suggested lists follow, each a separate type, placed by the text after
      ' StockLocation_.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList)
      ' Stocktake lists. VATRate below ends the alphabetical run.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList)
      ' Stocktake entries use the lower-case t spelling, unlike Asset_StockTakeSearch near the
      ' start.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_WebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList)
      ' VATRate closes the alphabetical run after 167 calls. The remaining 23 calls form the two
      ' unsorted groups that follow.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.VATRate.CacheItemList)
      ' The alphabetical order stops here. The user, security group, permission and session lists
      ' form their own group. Add a new type of that kind here, not in the alphabetical run above.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBSecurityGroup.CacheItemList)
      ' The user group holds 14 calls, from DBSecurityGroup through UnauthorisedSession. Within
      ' the group the entries also run in alphabetical order.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.CacheItemList)
      ' The three Is…Pending entries are separate types. Each needs its own call when a related
      ' type is added or renamed.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_Options.CacheItemList)
      ' DBUser_SQLServerList sits in the user group, while the two SQLUser entries sort later in
      ' the same group under S.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Permissions.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList)
      ' UnauthorisedSession ends the user group. The configuration group begins on the next call.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList)
      ' Configuration, scheduling, error log and website action lists form a further group. They
      ' sit after the user group, not in alphabetical position.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList)
      ' The configuration group holds 9 calls, from Config through WebsiteAction.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.Config_UpdateScript.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBSchedule.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.DBScheduler_List.CacheItemList)
      ' The three ErrorLog entries sit in the configuration group, not in the alphabetical run
      ' where E would place them.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ErrorLog_Summary.CacheItemList)
      ' WebsiteAction is the final call. It is cleared only when all 189 calls before it return
      ' without throwing.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.WebsiteAction.CacheItemList)
    End Sub

    ''' <summary>
    ''' Call this after a client invoice query is deleted. It clears 11 lists, a much narrower set
    ''' than the save path. Ten of them also appear in ExpireSaveRelatedCache;
    ''' ClientInvoiceQueryFile appears only here. As with the save path, there is no Try block, so
    ''' an exception from one call skips every call after it.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      ' The seven ClientInvoice entries run in the same order as in ExpireSaveRelatedCache.
      ' Comparing the two methods line by line stays simple while the order matches.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList)
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList)
      ' ClientInvoice_Web ends the seven ClientInvoice entries shared with the save path. None of
      ' the save-only ClientInvoice line, file or summary lists are cleared here.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList)
      ' These are the silo's own two lists, cleared here as on save.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList)
      ' After this call come ClientInvoiceQueryFile, unique to this method, and
      ' FileRef_OrphanList. A failure here or earlier leaves both of them uncleared.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList)
      ' The save list does not include this type. This is the only method in the class that clears
      ' it.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList)
      ' Shared with the save path.
      Helpers.Extensions.Clear(GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList)
    End Sub

#End Region

  End Class
End Namespace
