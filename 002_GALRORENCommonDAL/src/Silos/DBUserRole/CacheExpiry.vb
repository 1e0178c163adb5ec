Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUserRole
''' <summary>
''' Holds the two routines that expire cached data after a user role is saved or deleted. Both empty
''' each listed cache in full rather than removing entries for one role, so nothing cached for any
''' user or role before the change survives the call.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Run after a role save. It takes no role identifier, so it empties the same set of lists
  ''' whichever role changed. A list is expired only if it appears below; a list left out keeps
  ''' serving entries cached before the save. There is no Try block, so if any Clear throws, the
  ''' exception leaves the sub and every list after that line keeps its entries.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' APSV.DataLayer is evaluated once for the whole With block, so every line below clears a
    ' member of that same object. Each Clear is a separate call and nothing here holds a lock
    ' across the sequence. Code running at the same time can see some lists already empty and
    ' others not yet cleared.
    With APSV.DataLayer
      ' Business lists come first: assets, check-in, invoicing and pricing, conveyor, movements,
      ' sales orders, stock locations and stocktake. They are cleared even where the name suggests
      ' reference data, such as ServiceType or VATRate, because the whole set is expired on every
      ' role change.
      .Asset.CacheItemList.Clear
      ' Every statement here has one shape: read a member of the With object, read its
      ' CacheItemList, then call Clear with the parentheses left off, which Visual Basic allows
      ' for a call with no arguments. If either member returns Nothing, that line throws a
      ' NullReferenceException and no later line in the sub runs.
      .Asset_DispatchOrderProcessing.CacheItemList.Clear
      .Asset_DispatchPalletList.CacheItemList.Clear
      ' Each Asset_ variant is its own member with its own CacheItemList and gets its own Clear. A
      ' list the data layer gains later keeps its entries after a role change until a line for it
      ' is added here and at the same place in ExpireDeleteRelatedCache.
      .Asset_Editor.CacheItemList.Clear
      .Asset_Export.CacheItemList.Clear
      .Asset_List.CacheItemList.Clear
      .Asset_MissingStockLocationID.CacheItemList.Clear
      .Asset_OverviewList.CacheItemList.Clear
      .Asset_Query.CacheItemList.Clear
      .Asset_Search.CacheItemList.Clear
      .Asset_StockCageList.CacheItemList.Clear
      .Asset_StockTakeSearch.CacheItemList.Clear
      ' Visual Basic names ignore case, so the different spellings StockTake and Stocktake do not
      ' make these two names distinct; the word Simple does. Search case-insensitively when
      ' looking for a stocktake list in either routine.
      .Asset_StocktakeSimpleSearch.CacheItemList.Clear
      .Asset_Web.CacheItemList.Clear
      .Asset_WebList.CacheItemList.Clear
      ' Names with an underscore come before longer names that share their prefix, so
      ' Asset_WebList comes before AssetCheckIn. Keep that ordering when inserting a list so this
      ' routine and the delete routine still line up entry for entry.
      .AssetCheckIn.CacheItemList.Clear
      .AssetCheckIn_List.CacheItemList.Clear
      .AssetEvent.CacheItemList.Clear
      .AssetMatchType.CacheItemList.Clear
      .AssetPreCheckIn_List.CacheItemList.Clear
      .AssetPreCheckInItem_ExportList.CacheItemList.Clear
      .AssetPreCheckInItem_FullList.CacheItemList.Clear
      .AssetPreCheckInItem_List.CacheItemList.Clear
      .AssetPreCheckInItem_Search.CacheItemList.Clear
      .AssetPreCheckInItem_SummaryList.CacheItemList.Clear
      .AssetStatus.CacheItemList.Clear
      .AssetStatus_CurrentList.CacheItemList.Clear
      .AssetStorage_List.CacheItemList.Clear
      .AssetStorage_ReportList.CacheItemList.Clear
      .AssetStorage_Summary_ReportList.CacheItemList.Clear
      ' Counting the unnumbered Asset line, 30 asset, check-in and storage lists have been cleared
      ' before this one, which opens the client invoicing and pricing lists.
      .ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear
      .ClientInvoiceLine_AssetActivity.CacheItemList.Clear
      .ClientInvoiceLine_ReportList.CacheItemList.Clear
      .ClientInvoiceLine_Summary.CacheItemList.Clear
      ' ClientInvoiceLineType_GridList here and InvoiceLineType_List and
      ' InvoiceLineType_SimpleList further down are all cleared in one call, though they sit apart
      ' because of the ordering.
      .ClientInvoiceLineType_GridList.CacheItemList.Clear
      .ClientPrice_List.CacheItemList.Clear
      .ClientPriceItem.CacheItemList.Clear
      .ClientPriceReview_FullList.CacheItemList.Clear
      ' Config_ConveyorMode and Config_ConveyorWebDetails are cleared here among the business
      ' lists, not in the Config group that ends the sub. Checking only that last group for config
      ' lists will miss these two.
      .Config_ConveyorMode.CacheItemList.Clear
      .Config_ConveyorWebDetails.CacheItemList.Clear
      .Contact_InvoiceRecipientList.CacheItemList.Clear
      ' ConveyorAsset, ConveyorLane and ConveyorLane_List are three separate members, each cleared
      ' on its own line.
      .ConveyorAsset.CacheItemList.Clear
      .ConveyorLane.CacheItemList.Clear
      .ConveyorLane_List.CacheItemList.Clear
      ' DBUser_SimpleList and DBUserRole_SimpleList sit in the alphabetical business block, not
      ' with the user and security lists further down. Look for them here when checking whether a
      ' user or role list is expired.
      .DBUser_SimpleList.CacheItemList.Clear
      .DBUserRole_SimpleList.CacheItemList.Clear
      ' After the two simple user and role lists, the business ordering picks up again and runs
      ' unbroken to VATRate.
      .DestructionCertificate_AssetList.CacheItemList.Clear
      .DispatchOrder_StockCageValidate.CacheItemList.Clear
      .FileRef_OrphanList.CacheItemList.Clear
      .ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear
      .ForeignAsset_OriginatorRecipientList.CacheItemList.Clear
      .InvoiceLineType_List.CacheItemList.Clear
      .InvoiceLineType_SimpleList.CacheItemList.Clear
      .Location.CacheItemList.Clear
      .ManufactureYear.CacheItemList.Clear
      ' The ten Movement_ lists form one unbroken run, ending just before MovementType_SimpleList.
      .Movement_AssetList.CacheItemList.Clear
      .Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
      .Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
      .Movement_DispatchOrderProcessedList.CacheItemList.Clear
      .Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
      .Movement_DispatchPalletList.CacheItemList.Clear
      .Movement_List.CacheItemList.Clear
      .Movement_ReportList.CacheItemList.Clear
      .Movement_StockCageAssetList.CacheItemList.Clear
      .Movement_StocktakeList.CacheItemList.Clear
      .MovementType_SimpleList.CacheItemList.Clear
      ' PickList and PickList_List are cleared here, while StockLocationMovement_PickListList
      ' comes later in the StockLocationMovement run. All three are empty only once the sub has
      ' got past that later line.
      .PickList.CacheItemList.Clear
      .PickList_List.CacheItemList.Clear
      .RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear
      .RepatAssetAllOwner_RecipientList.CacheItemList.Clear
      .RepatAssetDecision.CacheItemList.Clear
      .RepatAssetStatus.CacheItemList.Clear
      ' The SalesOrder_ run holds eight lists, from SalesOrder to SalesOrder_Search, and comes
      ' before the SalesOrderLine run because of the underscore ordering.
      .SalesOrder.CacheItemList.Clear
      .SalesOrder_Add.CacheItemList.Clear
      .SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
      .SalesOrder_List.CacheItemList.Clear
      .SalesOrder_OriginatorRecipientList.CacheItemList.Clear
      .SalesOrder_Report.CacheItemList.Clear
      .SalesOrder_SalesOrderLoadList.CacheItemList.Clear
      .SalesOrder_Search.CacheItemList.Clear
      ' The SalesOrderLine run goes from here to SalesOrderLine_WebAuditTrail: 48 lists, the
      ' longest run sharing one prefix in the sub. All of them are cleared on each call, whichever
      ' role was saved.
      .SalesOrderLine.CacheItemList.Clear
      .SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
      .SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
      .SalesOrderLine_AuditTrail.CacheItemList.Clear
      .SalesOrderLine_ByAssetID.CacheItemList.Clear
      .SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
      .SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
      .SalesOrderLine_CheckedInList.CacheItemList.Clear
      .SalesOrderLine_CheckedInWebList.CacheItemList.Clear
      .SalesOrderLine_CheckInEditor.CacheItemList.Clear
      .SalesOrderLine_ConveyorList.CacheItemList.Clear
      .SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
      .SalesOrderLine_DestructionList.CacheItemList.Clear
      .SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
      ' Lists whose names start with Is, such as this one, are emptied by the same Clear call as
      ' the others; the code does not treat them differently.
      .SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
      .SalesOrderLine_LastCheckedIn.CacheItemList.Clear
      .SalesOrderLine_List.CacheItemList.Clear
      .SalesOrderLine_MissingFileRefID.CacheItemList.Clear
      .SalesOrderLine_MoreWorkReq.CacheItemList.Clear
      .SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
      .SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
      .SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
      .SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
      .SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
      .SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
      .SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
      .SalesOrderLine_ProcessingSearch.CacheItemList.Clear
      .SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
      .SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
      .SalesOrderLine_RepatList.CacheItemList.Clear
      .SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
      .SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
      .SalesOrderLine_SimpleList.CacheItemList.Clear
      .SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
      .SalesOrderLine_Summary_ReportList.CacheItemList.Clear
      .SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
      .SalesOrderLine_WebAuditTrail.CacheItemList.Clear
      ' SalesOrderLoad, SalesOrderStatus, SalesOrderTransferLine_List and SalesOrderType come
      ' after the SalesOrderLine run, not next to SalesOrder, because the ordering places
      ' SalesOrderLine ahead of them. Search by prefix, not by position.
      .SalesOrderLoad.CacheItemList.Clear
      .SalesOrderLoad_List.CacheItemList.Clear
      .SalesOrderLoad_Search.CacheItemList.Clear
      .SalesOrderStatus.CacheItemList.Clear
      .SalesOrderTransferLine_List.CacheItemList.Clear
      .SalesOrderType.CacheItemList.Clear
      ' ServiceType and ServiceType_All are separate members and both are cleared; clearing one
      ' here does not stand in for the other.
      .ServiceType.CacheItemList.Clear
      .ServiceType_All.CacheItemList.Clear
      ' The StockLocation_ run holds 14 lists, from StockLocation_CheckInArea to
      ' StockLocation_Summary.
      .StockLocation_CheckInArea.CacheItemList.Clear
      .StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
      .StockLocation_HandlingUnitList.CacheItemList.Clear
      .StockLocation_ItemList.CacheItemList.Clear
      .StockLocation_ItemReportList.CacheItemList.Clear
      .StockLocation_StockCage.CacheItemList.Clear
      .StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
      .StockLocation_StockCageList.CacheItemList.Clear
      .StockLocation_StockCageSimpleList.CacheItemList.Clear
      .StockLocation_StockLocationList.CacheItemList.Clear
      .StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
      .StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
      .StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
      .StockLocation_Summary.CacheItemList.Clear
      ' The six StockLocationMovement lists come after every StockLocation_ list, as the
      ' underscore ordering places them.
      .StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
      .StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
      .StockLocationMovement_List.CacheItemList.Clear
      .StockLocationMovement_PickListList.CacheItemList.Clear
      .StockLocationMovement_ReportList.CacheItemList.Clear
      .StockLocationMovement_StocktakeList.CacheItemList.Clear
      ' The stocktake lists are spread out: Asset_StockTakeSearch, Movement_StocktakeList and
      ' StockLocationMovement_StocktakeList are cleared above, and these four here.
      .StocktakeAsset.CacheItemList.Clear
      .StocktakeAsset_FullList.CacheItemList.Clear
      .StocktakeAsset_WebList.CacheItemList.Clear
      .StocktakeItem_FullList.CacheItemList.Clear
      ' VATRate closes the business lists. If no earlier line has thrown, 161 lists have been
      ' emptied at this point.
      .VATRate.CacheItemList.Clear
      ' User, role and security lists follow the business lists: groups, users, permissions, row
      ' security, SQL login checks and unauthorised sessions. Within one call, the business caches
      ' are therefore emptied before these.
      .DBSecurityGroup.CacheItemList.Clear
      ' DBUser is followed by seven DBUser_ lists. The eighth, DBUser_SimpleList, was cleared
      ' earlier among the business lists.
      .DBUser.CacheItemList.Clear
      .DBUser_DALSecurity.CacheItemList.Clear
      .DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
      .DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
      .DBUser_IsVerifyEmailPending.CacheItemList.Clear
      .DBUser_List.CacheItemList.Clear
      .DBUser_Options.CacheItemList.Clear
      .DBUser_SQLServerList.CacheItemList.Clear
      ' DBUserPermission sits between the DBUser lists and the DBUserRole lists because of the
      ' ordering.
      .DBUserPermission.CacheItemList.Clear
      ' DBUserRole is the 172nd list cleared in this sub, after the 161 business lists,
      ' DBSecurityGroup, DBUser, its seven variants and DBUserPermission.
      .DBUserRole.CacheItemList.Clear
      .DBUserRole_InvalidSQLRole.CacheItemList.Clear
      .DBUserRole_MissingSQLRole.CacheItemList.Clear
      ' DBUserRoleSecurity and its two variants are three separate members, cleared one after
      ' another.
      .DBUserRoleSecurity.CacheItemList.Clear
      .DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear
      .DBUserRoleSecurity_List.CacheItemList.Clear
      ' Permissions and Permissions_Web are two members, and each is cleared here.
      .Permissions.CacheItemList.Clear
      .Permissions_Web.CacheItemList.Clear
      .RowSecurity.CacheItemList.Clear
      ' SQLUser_Invalid and SQLUser_Missing are cleared a few lines after
      ' DBUserRole_InvalidSQLRole and DBUserRole_MissingSQLRole, so all four are empty once this
      ' group finishes.
      .SQLUser_Invalid.CacheItemList.Clear
      .SQLUser_Missing.CacheItemList.Clear
      ' UnauthorisedSession ends the security group. The group has 22 lists, counted from
      ' DBSecurityGroup to here.
      .UnauthorisedSession.CacheItemList.Clear
      ' Config, scheduler, error-log and website-action lists close the sequence. They are also
      ' emptied on every role save.
      .Config.CacheItemList.Clear
      ' Config_UpdateScript is cleared with Config in this closing group of nine lists, apart from
      ' the two Config_Conveyor lists in the business block.
      .Config_UpdateScript.CacheItemList.Clear
      .DBSchedule.CacheItemList.Clear
      .DBScheduleJob.CacheItemList.Clear
      .DBScheduler_List.CacheItemList.Clear
      ' The three ErrorLog lists are cleared together, one after another.
      .ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      .ErrorLog_SQLTimeoutList.CacheItemList.Clear
      .ErrorLog_Summary.CacheItemList.Clear
      ' WebsiteAction is the last Clear. If the sub returns without an exception, all 192 lists it
      ' names have been emptied: 161 business, 22 security and 9 config.
      .WebsiteAction.CacheItemList.Clear
    End With
  End Sub

  ''' <summary>
  ''' Run after a role delete. It clears the same lists in the same order as ExpireSaveRelatedCache.
  ''' Like the save routine, it takes no role identifier and
  ''' has no Try block, so an exception from any Clear leaves the lists after that line holding
  ''' their entries.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    ' APSV.DataLayer is evaluated once for the With block. As in the save routine, the Clear calls
    ' run one after another with no lock across them.
    With APSV.DataLayer
      ' Each line has the same shape as in the save routine and clears one member's CacheItemList,
      ' 192 in all. The two routines are written out separately and nothing in this class compares
      ' them, so make any added or removed list the same edit in both, at the same position.
      .Asset.CacheItemList.Clear
      .Asset_DispatchOrderProcessing.CacheItemList.Clear
      .Asset_DispatchPalletList.CacheItemList.Clear
      .Asset_Editor.CacheItemList.Clear
      .Asset_Export.CacheItemList.Clear
      .Asset_List.CacheItemList.Clear
      .Asset_MissingStockLocationID.CacheItemList.Clear
      .Asset_OverviewList.CacheItemList.Clear
      .Asset_Query.CacheItemList.Clear
      .Asset_Search.CacheItemList.Clear
      .Asset_StockCageList.CacheItemList.Clear
      .Asset_StockTakeSearch.CacheItemList.Clear
      .Asset_StocktakeSimpleSearch.CacheItemList.Clear
      ' The Asset_ variants are listed in the same order as in the save routine, which keeps a
      ' side-by-side check of the two routines line for line.
      .Asset_Web.CacheItemList.Clear
      .Asset_WebList.CacheItemList.Clear
      .AssetCheckIn.CacheItemList.Clear
      .AssetCheckIn_List.CacheItemList.Clear
      .AssetEvent.CacheItemList.Clear
      .AssetMatchType.CacheItemList.Clear
      .AssetPreCheckIn_List.CacheItemList.Clear
      .AssetPreCheckInItem_ExportList.CacheItemList.Clear
      .AssetPreCheckInItem_FullList.CacheItemList.Clear
      .AssetPreCheckInItem_List.CacheItemList.Clear
      .AssetPreCheckInItem_Search.CacheItemList.Clear
      .AssetPreCheckInItem_SummaryList.CacheItemList.Clear
      .AssetStatus.CacheItemList.Clear
      .AssetStatus_CurrentList.CacheItemList.Clear
      .AssetStorage_List.CacheItemList.Clear
      .AssetStorage_ReportList.CacheItemList.Clear
      .AssetStorage_Summary_ReportList.CacheItemList.Clear
      .ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear
      .ClientInvoiceLine_AssetActivity.CacheItemList.Clear
      .ClientInvoiceLine_ReportList.CacheItemList.Clear
      .ClientInvoiceLine_Summary.CacheItemList.Clear
      .ClientInvoiceLineType_GridList.CacheItemList.Clear
      .ClientPrice_List.CacheItemList.Clear
      .ClientPriceItem.CacheItemList.Clear
      .ClientPriceReview_FullList.CacheItemList.Clear
      ' As in the save routine, the two Config_Conveyor lists are cleared among the business
      ' lists, not with Config near the end.
      .Config_ConveyorMode.CacheItemList.Clear
      .Config_ConveyorWebDetails.CacheItemList.Clear
      .Contact_InvoiceRecipientList.CacheItemList.Clear
      .ConveyorAsset.CacheItemList.Clear
      .ConveyorLane.CacheItemList.Clear
      .ConveyorLane_List.CacheItemList.Clear
      ' Here too DBUser_SimpleList and DBUserRole_SimpleList are cleared among the business lists,
      ' well before DBUser and DBUserRole.
      .DBUser_SimpleList.CacheItemList.Clear
      .DBUserRole_SimpleList.CacheItemList.Clear
      .DestructionCertificate_AssetList.CacheItemList.Clear
      .DispatchOrder_StockCageValidate.CacheItemList.Clear
      .FileRef_OrphanList.CacheItemList.Clear
      .ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear
      .ForeignAsset_OriginatorRecipientList.CacheItemList.Clear
      .InvoiceLineType_List.CacheItemList.Clear
      .InvoiceLineType_SimpleList.CacheItemList.Clear
      .Location.CacheItemList.Clear
      .ManufactureYear.CacheItemList.Clear
      ' The same ten Movement_ lists run here as in the save routine, followed by
      ' MovementType_SimpleList.
      .Movement_AssetList.CacheItemList.Clear
      .Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
      .Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
      .Movement_DispatchOrderProcessedList.CacheItemList.Clear
      .Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
      .Movement_DispatchPalletList.CacheItemList.Clear
      .Movement_List.CacheItemList.Clear
      .Movement_ReportList.CacheItemList.Clear
      .Movement_StockCageAssetList.CacheItemList.Clear
      .Movement_StocktakeList.CacheItemList.Clear
      .MovementType_SimpleList.CacheItemList.Clear
      .PickList.CacheItemList.Clear
      .PickList_List.CacheItemList.Clear
      .RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear
      .RepatAssetAllOwner_RecipientList.CacheItemList.Clear
      .RepatAssetDecision.CacheItemList.Clear
      .RepatAssetStatus.CacheItemList.Clear
      .SalesOrder.CacheItemList.Clear
      .SalesOrder_Add.CacheItemList.Clear
      .SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
      .SalesOrder_List.CacheItemList.Clear
      .SalesOrder_OriginatorRecipientList.CacheItemList.Clear
      .SalesOrder_Report.CacheItemList.Clear
      .SalesOrder_SalesOrderLoadList.CacheItemList.Clear
      .SalesOrder_Search.CacheItemList.Clear
      ' The 48-list SalesOrderLine run matches the save routine entry for entry.
      .SalesOrderLine.CacheItemList.Clear
      .SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
      .SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
      .SalesOrderLine_AuditTrail.CacheItemList.Clear
      .SalesOrderLine_ByAssetID.CacheItemList.Clear
      .SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
      .SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
      .SalesOrderLine_CheckedInList.CacheItemList.Clear
      .SalesOrderLine_CheckedInWebList.CacheItemList.Clear
      .SalesOrderLine_CheckInEditor.CacheItemList.Clear
      .SalesOrderLine_ConveyorList.CacheItemList.Clear
      .SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
      .SalesOrderLine_DestructionList.CacheItemList.Clear
      .SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
      .SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
      .SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
      .SalesOrderLine_LastCheckedIn.CacheItemList.Clear
      .SalesOrderLine_List.CacheItemList.Clear
      .SalesOrderLine_MissingFileRefID.CacheItemList.Clear
      .SalesOrderLine_MoreWorkReq.CacheItemList.Clear
      .SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
      .SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
      .SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
      .SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
      .SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
      .SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
      .SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
      .SalesOrderLine_ProcessingSearch.CacheItemList.Clear
      .SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
      .SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
      .SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
      .SalesOrderLine_RepatList.CacheItemList.Clear
      .SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
      .SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
      .SalesOrderLine_SimpleList.CacheItemList.Clear
      .SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
      .SalesOrderLine_Summary_ReportList.CacheItemList.Clear
      .SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
      .SalesOrderLine_WebAuditTrail.CacheItemList.Clear
      .SalesOrderLoad.CacheItemList.Clear
      .SalesOrderLoad_List.CacheItemList.Clear
      .SalesOrderLoad_Search.CacheItemList.Clear
      .SalesOrderStatus.CacheItemList.Clear
      .SalesOrderTransferLine_List.CacheItemList.Clear
      .SalesOrderType.CacheItemList.Clear
      ' ServiceType and ServiceType_All are both cleared, as on save.
      .ServiceType.CacheItemList.Clear
      .ServiceType_All.CacheItemList.Clear
      .StockLocation_CheckInArea.CacheItemList.Clear
      .StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
      .StockLocation_HandlingUnitList.CacheItemList.Clear
      .StockLocation_ItemList.CacheItemList.Clear
      .StockLocation_ItemReportList.CacheItemList.Clear
      .StockLocation_StockCage.CacheItemList.Clear
      .StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
      .StockLocation_StockCageList.CacheItemList.Clear
      .StockLocation_StockCageSimpleList.CacheItemList.Clear
      .StockLocation_StockLocationList.CacheItemList.Clear
      ' The StockLocation_ run of 14 lists continues here, in the save routine's order.
      .StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
      .StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
      .StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
      .StockLocation_Summary.CacheItemList.Clear
      .StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
      .StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
      .StockLocationMovement_List.CacheItemList.Clear
      .StockLocationMovement_PickListList.CacheItemList.Clear
      .StockLocationMovement_ReportList.CacheItemList.Clear
      .StockLocationMovement_StocktakeList.CacheItemList.Clear
      .StocktakeAsset.CacheItemList.Clear
      .StocktakeAsset_FullList.CacheItemList.Clear
      .StocktakeAsset_WebList.CacheItemList.Clear
      .StocktakeItem_FullList.CacheItemList.Clear
      ' VATRate again closes the 161 business lists, and the security group follows straight on
      ' from it.
      .VATRate.CacheItemList.Clear
      ' DBSecurityGroup opens the 22 security lists of the delete path.
      .DBSecurityGroup.CacheItemList.Clear
      .DBUser.CacheItemList.Clear
      .DBUser_DALSecurity.CacheItemList.Clear
      .DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
      .DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
      .DBUser_IsVerifyEmailPending.CacheItemList.Clear
      .DBUser_List.CacheItemList.Clear
      .DBUser_Options.CacheItemList.Clear
      .DBUser_SQLServerList.CacheItemList.Clear
      .DBUserPermission.CacheItemList.Clear
      ' DBUserRole is again the 172nd list cleared, so 171 other lists are emptied before the
      ' role's own list in this routine too.
      .DBUserRole.CacheItemList.Clear
      .DBUserRole_InvalidSQLRole.CacheItemList.Clear
      .DBUserRole_MissingSQLRole.CacheItemList.Clear
      .DBUserRoleSecurity.CacheItemList.Clear
      ' Both the save and delete paths clear DBUserRoleSecurity_IsFullAccess.
      .DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear
      .DBUserRoleSecurity_List.CacheItemList.Clear
      .Permissions.CacheItemList.Clear
      .Permissions_Web.CacheItemList.Clear
      .RowSecurity.CacheItemList.Clear
      ' The SQLUser pair is cleared after the DBUserRole SQL-role lists, as in the save routine.
      .SQLUser_Invalid.CacheItemList.Clear
      .SQLUser_Missing.CacheItemList.Clear
      .UnauthorisedSession.CacheItemList.Clear
      ' Config opens the closing group of nine lists here, the same group that ends the save
      ' routine.
      .Config.CacheItemList.Clear
      .Config_UpdateScript.CacheItemList.Clear
      .DBSchedule.CacheItemList.Clear
      .DBScheduleJob.CacheItemList.Clear
      .DBScheduler_List.CacheItemList.Clear
      .ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      .ErrorLog_SQLTimeoutList.CacheItemList.Clear
      .ErrorLog_Summary.CacheItemList.Clear
      ' WebsiteAction is the last line here as well. Both routines empty the same 192 lists in the
      ' same order, so either one leaves the cache in the same state when it returns.
      .WebsiteAction.CacheItemList.Clear
    End With
  End Sub

End Class
End Namespace
