Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceFile

  ''' <summary>
  ''' Shared entry points for emptying cached lists after a client invoice file changes. Neither
  ''' method takes an argument, so each clears whole lists for every client and file, not just the
  ''' entries tied to the changed record.
  ''' </summary>
  Public Class CacheExpiry

#Region "Methods - Public - Shared"

    ''' <summary>
    ''' Called after a save. It clears 190 lists, reaching well past invoices into assets, sales
    ''' orders, stock locations, users, configuration and scheduling. All ten lists cleared on
    ''' delete are also in this set, so a list added to the delete method belongs here too.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' There is no error handling. If any Clear throws, every call below it is skipped and those
      ' lists keep their old contents until something else clears them. Entries in this first
      ' block run alphabetically by type name, from Asset to VATRate, which makes a missing or
      ' doubled entry easy to spot.
      Call APSV.DataLayer.Asset.CacheItemList.Clear
      ' Names sort without regard to case, and an underscore sorts before any letter. That is why
      ' Asset_DispatchOrderProcessing through Asset_WebList come before AssetCheckIn, and
      ' SalesOrder_Search comes before SalesOrderLine. To place a new type, compare it character
      ' by character with its neighbours by that rule.
      Call APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
      Call APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
      Call APSV.DataLayer.Asset_Editor.CacheItemList.Clear
      Call APSV.DataLayer.Asset_Export.CacheItemList.Clear
      Call APSV.DataLayer.Asset_List.CacheItemList.Clear
      Call APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
      Call APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
      Call APSV.DataLayer.Asset_Query.CacheItemList.Clear
      Call APSV.DataLayer.Asset_Search.CacheItemList.Clear
      Call APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
      Call APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
      Call APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
      Call APSV.DataLayer.Asset_Web.CacheItemList.Clear
      Call APSV.DataLayer.Asset_WebList.CacheItemList.Clear
      ' Each base type that is listed comes ahead of its underscore variants. So AssetCheckIn
      ' precedes AssetCheckIn_List, and AssetStatus precedes AssetStatus_CurrentList. The same
      ' holds for every family further down.
      Call APSV.DataLayer.AssetCheckIn.CacheItemList.Clear
      Call APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
      Call APSV.DataLayer.AssetEvent.CacheItemList.Clear
      Call APSV.DataLayer.AssetMatchType.CacheItemList.Clear
      Call APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear
      Call APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
      Call APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
      Call APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear
      Call APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
      Call APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
      Call APSV.DataLayer.AssetStatus.CacheItemList.Clear
      Call APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
      Call APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
      Call APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
      Call APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
      Call APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear
      ' ClientInvoice through ClientInvoice_Web are the first seven of the ten lists the delete
      ' method also clears, and they run in the same order there. If one of these is renamed or
      ' removed, change both methods to keep the delete set inside this one.
      Call APSV.DataLayer.ClientInvoice.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear
      ' The ClientInvoiceCreditLine, DebitLine, Line, Query and SummaryLine lists from here down
      ' are cleared on save only. After a delete they keep their entries until the next save or
      ' another clear reaches them.
      Call APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear
      ' ClientInvoiceFile and ClientInvoiceFile_WebList also come right after the ClientInvoice
      ' family in the delete method, matching their relative order here.
      Call APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear
      ' ClientPrice_List precedes ClientPriceItem because the underscore sorts ahead of the letter
      ' I.
      Call APSV.DataLayer.ClientPrice_List.CacheItemList.Clear
      Call APSV.DataLayer.ClientPriceItem.CacheItemList.Clear
      Call APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear
      ' Config_ConveyorMode and Config_ConveyorWebDetails sit in this first block, while Config
      ' and Config_UpdateScript are in the third. A shared prefix doesn't decide the block. Before
      ' adding any Config entry, search all three blocks for an existing one.
      Call APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
      Call APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
      Call APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear
      Call APSV.DataLayer.ConveyorAsset.CacheItemList.Clear
      Call APSV.DataLayer.ConveyorLane.CacheItemList.Clear
      Call APSV.DataLayer.ConveyorLane_List.CacheItemList.Clear
      ' DBUser_SimpleList sits here, while DBUser, DBUser_List and the other DBUser lists are in
      ' the second block. Checking only one block for a DBUser entry can miss it.
      Call APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear
      Call APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
      Call APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
      ' FileRef_OrphanList is the one list outside the ClientInvoice and ClientInvoiceFile
      ' families that the delete method also clears.
      Call APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear
      Call APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear
      Call APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear
      ' InvoiceLineType_List and InvoiceLineType_SimpleList land far from
      ' ClientInvoiceLineType_GridList because sorting uses the whole type name. When checking
      ' which lists cover a given table, search by the trailing part of the name rather than by
      ' position.
      Call APSV.DataLayer.InvoiceLineType_List.CacheItemList.Clear
      Call APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear
      Call APSV.DataLayer.Location.CacheItemList.Clear
      Call APSV.DataLayer.ManufactureYear.CacheItemList.Clear
      Call APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
      Call APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
      Call APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
      Call APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
      Call APSV.DataLayer.MovementType_SimpleList.CacheItemList.Clear
      ' PickList precedes PickList_List, and ConveyorLane precedes ConveyorLane_List above, both
      ' by the same base-before-variant rule.
      Call APSV.DataLayer.PickList.CacheItemList.Clear
      Call APSV.DataLayer.PickList_List.CacheItemList.Clear
      Call APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear
      Call APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear
      Call APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear
      Call APSV.DataLayer.RepatAssetStatus.CacheItemList.Clear
      ' The SalesOrder, SalesOrderLine and SalesOrderLoad families make up most of this block.
      ' SalesOrderLine alone has 48 entries here, and none of them is cleared by the delete
      ' method.
      Call APSV.DataLayer.SalesOrder.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
      ' The SalesOrderLine base type opens its family. Every variant after it shares the
      ' SalesOrderLine_ prefix and runs in name order after the underscore.
      Call APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
      ' CheckedInList and CheckedInWebList come before CheckInEditor. Comparing "CheckedIn" with
      ' "CheckIn" reaches e against I, and without regard to case e sorts first.
      Call APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
      ' SalesOrderLine_RepatList comes before SalesOrderLine_RepatriationTransferList. After
      ' "Repat", L is compared with r, and l sorts ahead of r when case is ignored.
      Call APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
      ' SalesOrderLoad and its two variants follow the last SalesOrderLine entry.
      ' SalesOrderStatus, SalesOrderTransferLine_List and SalesOrderType close the SalesOrder
      ' prefix.
      Call APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderStatus.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
      Call APSV.DataLayer.SalesOrderType.CacheItemList.Clear
      Call APSV.DataLayer.ServiceType.CacheItemList.Clear
      Call APSV.DataLayer.ServiceType_All.CacheItemList.Clear
      ' The fourteen StockLocation entries from here down have no base StockLocation entry among
      ' them. Every one carries an underscore suffix.
      Call APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
      Call APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
      ' StocktakeAsset follows StockLocation_Summary because, with case ignored, "stockl" sorts
      ' before "stockt". A case-sensitive sort would reverse them, so use the same rule when
      ' inserting here.
      Call APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
      Call APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
      Call APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear
      Call APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
      ' VATRate closes the first block. The next block starts over at D, so a name's place in the
      ' alphabet alone doesn't show which block holds it.
      Call APSV.DataLayer.VATRate.CacheItemList.Clear
      ' A second alphabetical run starts here and covers user, security group, permission and
      ' session lists. Add new entries of that kind to this block rather than to the block above.
      Call APSV.DataLayer.DBSecurityGroup.CacheItemList.Clear
      ' DBSecurityGroup precedes DBUser here, and DBUserRoleSecurity_List follows every DBUser_
      ' entry because its suffix begins after the shared "DBUser" with R rather than an
      ' underscore.
      Call APSV.DataLayer.DBUser.CacheItemList.Clear
      Call APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear
      Call APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
      Call APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
      Call APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
      Call APSV.DataLayer.DBUser_List.CacheItemList.Clear
      Call APSV.DataLayer.DBUser_Options.CacheItemList.Clear
      ' DBUser_SQLServerList follows DBUser_Options because, ignoring case, o sorts before s.
      Call APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
      Call APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
      ' Permissions, the two SQLUser lists and UnauthorisedSession complete the second block in
      ' name order after the DB prefixed entries.
      Call APSV.DataLayer.Permissions.CacheItemList.Clear
      Call APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear
      Call APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear
      Call APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear
      ' A third alphabetical run starts here and covers configuration, scheduling, error-log and
      ' website lists.
      Call APSV.DataLayer.Config.CacheItemList.Clear
      ' Config_UpdateScript follows Config under the base-before-variant rule that the first block
      ' also keeps.
      Call APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear
      ' DBSchedule, DBScheduleJob and DBScheduler_List run in that order. After "DBSchedule" the
      ' bare name is shortest, then j sorts before r.
      Call APSV.DataLayer.DBSchedule.CacheItemList.Clear
      Call APSV.DataLayer.DBScheduleJob.CacheItemList.Clear
      Call APSV.DataLayer.DBScheduler_List.CacheItemList.Clear
      ' The three ErrorLog entries sort as SQLTimeoutAlertText, SQLTimeoutList, Summary, since
      ' "SQLTimeoutA" sorts before "SQLTimeoutL", and q sorts before u.
      Call APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      Call APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
      Call APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear
      ' WebsiteAction is the last call. The Sub returns nothing, so a caller learns of a failure
      ' only through an exception that leaves it, and cannot tell how many lists were cleared
      ' before it.
      Call APSV.DataLayer.WebsiteAction.CacheItemList.Clear

    End Sub

    ''' <summary>
    ''' Called after a delete. It clears only the ClientInvoice, ClientInvoiceFile and
    ''' FileRef_OrphanList families, ten lists in all. Every other list that the save method clears
    ''' keeps whatever it held before the delete.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      ' As in the save method, an exception here skips the remaining calls.
      Call APSV.DataLayer.ClientInvoice.CacheItemList.Clear
      ' The ten calls keep the same relative order as in the save method. A list added to that
      ' method's ClientInvoice family fits in this method at the matching place.
      Call APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear
      ' The two ClientInvoiceFile lists are cleared after the ClientInvoice family, as in the save
      ' method. If a ClientInvoice clear throws, these two are skipped.
      Call APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear
      Call APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear
      ' FileRef_OrphanList is the last call, so it is the one most likely to be skipped if an
      ' earlier clear throws. No list outside these ten is touched, so ClientInvoiceLine and the
      ' other line lists keep their contents after a delete.
      Call APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear

    End Sub

#End Region

  End Class

End Namespace
