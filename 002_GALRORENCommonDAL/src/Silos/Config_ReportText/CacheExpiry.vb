Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Config_ReportText
  ''' <summary>
  ''' Only shared members are shown here, so callers use CacheExpiry.ExpireSaveRelatedCache directly
  ''' and never need an instance.
  ''' </summary>
  Public Class CacheExpiry

#Region "For Save() referenced in multiple classes"

    ''' <summary>
    ''' Only Expire data that updates when an edit might need to update the cache immediately.
    ''' </summary>
    ''' <remarks>Necessary Evil Exception</remarks>
    Public Shared Sub ExpireSaveRelatedCache()
      ' The only caches this call clears are the ones listed below. A new cached data-layer type
      ' must be added here, or a save will leave its old entries in place. Each list is cleared as
      ' a whole, whatever record was saved. So one save empties every cached entry of these types,
      ' not just the entries the edit touched. The statements run in sequence with no handling
      ' between them. If one Clear throws, the exception leaves the method and every list after it
      ' keeps its entries. The order of the list is not relied on by this method.
      APSV.DataLayer.Asset.CacheItemList.Clear
      ' The Asset entry above and the Asset_ types from here each hold their own CacheItemList
      ' member, so clearing the Asset list alone leaves these processing, list, search, export and
      ' web results untouched; each type needs its own line.
      APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
      APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
      APSV.DataLayer.Asset_Editor.CacheItemList.Clear
      APSV.DataLayer.Asset_Export.CacheItemList.Clear
      APSV.DataLayer.Asset_List.CacheItemList.Clear
      APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
      APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
      APSV.DataLayer.Asset_Query.CacheItemList.Clear
      APSV.DataLayer.Asset_Search.CacheItemList.Clear
      APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
      APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
      APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
      APSV.DataLayer.Asset_Web.CacheItemList.Clear
      APSV.DataLayer.Asset_WebList.CacheItemList.Clear
      ' Check-in and pre-check-in types follow; AssetCheckIn and AssetCheckIn_List are distinct
      ' types, so deleting one of these lines stops only that type from being cleared while its
      ' sibling is still cleared.
      APSV.DataLayer.AssetCheckIn.CacheItemList.Clear
      APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
      APSV.DataLayer.AssetEvent.CacheItemList.Clear
      APSV.DataLayer.AssetMatchType.CacheItemList.Clear
      APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear
      APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
      APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
      APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear
      APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
      APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
      ' The status and storage lookups, including their report and summary lists, are cleared in
      ' the same call as the asset entries, so a save that reaches this method also clears these
      ' report types.
      APSV.DataLayer.AssetStatus.CacheItemList.Clear
      APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
      APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
      APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
      APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
      ' ClientAsset_ValbeTro_ImportCount and the client invoice and price types start here; the
      ' first group is kept in order of type name, so a new type is inserted at its place by name.
      APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear
      APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
      APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
      APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear
      APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear
      APSV.DataLayer.ClientPrice_List.CacheItemList.Clear
      APSV.DataLayer.ClientPriceItem.CacheItemList.Clear
      APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear
      ' Config_ConveyorMode and Config_ConveyorWebDetails sit in the alphabetical run, while the
      ' plain Config type is cleared in the closing group; anyone looking for config caches has to
      ' check both places.
      APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
      APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
      APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear
      ' ConveyorAsset, ConveyorLane and ConveyorLane_List are three distinct types with three
      ' separate lists, so each is named here rather than one of them standing for the others.
      APSV.DataLayer.ConveyorAsset.CacheItemList.Clear
      APSV.DataLayer.ConveyorLane.CacheItemList.Clear
      APSV.DataLayer.ConveyorLane_List.CacheItemList.Clear
      ' DBUser_SimpleList is cleared here in the alphabetical run, apart from the other DBUser
      ' types in the second group; when adding or moving a DBUser type, look in both groups so it
      ' is neither left out nor listed twice.
      APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear
      APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
      APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear
      APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear
      APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear
      APSV.DataLayer.InvoiceLineType_List.CacheItemList.Clear
      APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear
      ' Location and ManufactureYear are cleared on every call, with no condition, so even a save
      ' unrelated to them leaves their lists cleared afterward.
      APSV.DataLayer.Location.CacheItemList.Clear
      APSV.DataLayer.ManufactureYear.CacheItemList.Clear
      ' The four Movement types come in pairs, a list and a web list for check-in and for
      ' dispatch; each half of a pair has its own list, so clearing one does not clear its
      ' partner.
      APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
      APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
      APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
      APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
      APSV.DataLayer.MovementType_SimpleList.CacheItemList.Clear
      APSV.DataLayer.PickList.CacheItemList.Clear
      APSV.DataLayer.PickList_List.CacheItemList.Clear
      ' The repatriation recipient, decision and status types come next, each with its own list,
      ' and all of them are cleared before the first SalesOrder type.
      APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear
      APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear
      APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear
      APSV.DataLayer.RepatAssetStatus.CacheItemList.Clear
      ' SalesOrder and its add, list, recipient, report, load list and search types are each
      ' cleared here, so the same call that clears SalesOrder also clears the search and report
      ' types beside it.
      APSV.DataLayer.SalesOrder.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
      ' IsCheckedInServiceContractReq and LastCheckedIn are cleared the same way as the list types
      ' around them; the method treats every type alike, whatever its name suggests.
      APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
      ' Worked case: if this Clear throws, the 72 Clear calls after it, 51 in the rest of this
      ' group, 13 in the user group and 8 in the closing group, do not run.
      APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
      ' SalesOrderLoad and its list and search types close the sales order entries, followed by
      ' the status, transfer line and type lookups.
      APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear
      APSV.DataLayer.SalesOrderStatus.CacheItemList.Clear
      APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
      APSV.DataLayer.SalesOrderType.CacheItemList.Clear
      ' ServiceType and ServiceType_All are separate types, and both are cleared, so neither list
      ' is left out on a call.
      APSV.DataLayer.ServiceType.CacheItemList.Clear
      APSV.DataLayer.ServiceType_All.CacheItemList.Clear
      ' The StockLocation types, from check-in area through summary, come next; the suggested
      ' pallet and cage types are cleared too on each call.
      APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
      APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
      APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
      APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
      APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
      ' The stocktake asset and item types follow, and VATRate after them ends the alphabetical
      ' group.
      APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
      APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
      APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear
      APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
      APSV.DataLayer.VATRate.CacheItemList.Clear
      ' The list is alphabetical up to this point. From here it holds the user, security group,
      ' permission and session lookups. They are cleared on the same save path, so their cached
      ' values are also expired by any save that calls this method.
      APSV.DataLayer.DBSecurityGroup.CacheItemList.Clear
      ' DBUser and its security, pending-email, options and list types are cleared together, and
      ' on each call just as the asset and sales order types are.
      APSV.DataLayer.DBUser.CacheItemList.Clear
      APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear
      APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
      APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
      APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
      APSV.DataLayer.DBUser_List.CacheItemList.Clear
      APSV.DataLayer.DBUser_Options.CacheItemList.Clear
      APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
      APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
      ' Permissions, the two SQLUser types and UnauthorisedSession end this group; as with the
      ' rest, the method takes no argument, so it cannot limit clearing to the user or session
      ' that a save involved.
      APSV.DataLayer.Permissions.CacheItemList.Clear
      APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear
      APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear
      APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear
      ' The config, update script, schedule, error log and website action lookups close the list.
      ' They are grouped apart from the alphabetical run, so a new entry belongs in the matching
      ' group to keep each group easy to check.
      APSV.DataLayer.Config.CacheItemList.Clear
      ' Config_UpdateScript is cleared right after Config, and the three schedule types follow,
      ' all in this closing group rather than in the alphabetical run.
      APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear
      APSV.DataLayer.DBSchedule.CacheItemList.Clear
      APSV.DataLayer.DBScheduleJob.CacheItemList.Clear
      APSV.DataLayer.DBScheduler_List.CacheItemList.Clear
      ' The three ErrorLog types are cleared like any other type here; nothing in this method sets
      ' them apart.
      APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
      APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear
      ' WebsiteAction is the final Clear; the Sub then returns with no result, so a caller gets no
      ' report of what was cleared and sees a failure only as an exception from one of these
      ' calls.
      APSV.DataLayer.WebsiteAction.CacheItemList.Clear
    End Sub

#End Region


  End Class
End Namespace
