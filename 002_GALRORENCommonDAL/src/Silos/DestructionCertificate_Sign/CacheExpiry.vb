Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.DestructionCertificate_Sign

  ''' <summary>
  ''' Empties the cache lists of many data-layer types in a single call, so that later reads of
  ''' those types reload instead of reusing rows loaded earlier. The class holds no state of its
  ''' own. Its one shared method reaches each cache by qualified type name and calls Clear on it,
  ''' one line per type. The lines fall into three commented groups: processing data, user and
  ''' security data, and system-wide data. The calls run in the written order with no error
  ''' handling, so an exception from any Clear ends the pass and leaves every later list in the
  ''' method still filled.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Takes no arguments and empties each list whole, so every cached entry of these types is
    ''' dropped, not just those for the certificate just signed. The next read of any of these types
    ''' goes back to the data source.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      ' Lines in each group are kept roughly in name order, so check for an existing entry before
      ' adding one. A type that reflects a signing but is left off this list keeps serving its
      ' cached entries afterwards.
      DataLayer.Asset.CacheItemList.Clear
      ' Each Asset variant below has its own CacheItemList. Clearing the base Asset list on the
      ' line above does nothing to these editor, search, export, stock-cage and web lists, so
      ' every variant needs its own line.
      DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
      DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
      DataLayer.Asset_Editor.CacheItemList.Clear
      DataLayer.Asset_Export.CacheItemList.Clear
      DataLayer.Asset_List.CacheItemList.Clear
      DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
      DataLayer.Asset_OverviewList.CacheItemList.Clear
      DataLayer.Asset_Query.CacheItemList.Clear
      DataLayer.Asset_Search.CacheItemList.Clear
      DataLayer.Asset_StockCageList.CacheItemList.Clear
      DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
      DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
      DataLayer.Asset_Web.CacheItemList.Clear
      DataLayer.Asset_WebList.CacheItemList.Clear
      ' The check-in, pre-check-in and event types are separate types from Asset. Emptying the
      ' Asset lists above leaves these untouched until their own lines run.
      DataLayer.AssetCheckIn.CacheItemList.Clear
      DataLayer.AssetCheckIn_List.CacheItemList.Clear
      DataLayer.AssetEvent.CacheItemList.Clear
      DataLayer.AssetMatchType.CacheItemList.Clear
      DataLayer.AssetPreCheckIn_List.CacheItemList.Clear
      DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
      DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
      DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear
      DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
      DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
      ' Lookup-style types such as status, match type and storage are cleared in this pass as
      ' well. Their next reads reload too, not only those of the record lists.
      DataLayer.AssetStatus.CacheItemList.Clear
      DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
      DataLayer.AssetStorage_List.CacheItemList.Clear
      DataLayer.AssetStorage_ReportList.CacheItemList.Clear
      DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
      DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear
      ' The client invoice and price types belong to this processing group. A call to this method
      ' therefore also forces invoice line, summary and price lists to be read again.
      DataLayer.ClientInvoiceLine.CacheItemList.Clear
      DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
      DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
      DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
      DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear
      DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear
      DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear
      DataLayer.ClientPrice_List.CacheItemList.Clear
      DataLayer.ClientPriceItem.CacheItemList.Clear
      DataLayer.ClientPriceReview_FullList.CacheItemList.Clear
      ' These two Config_ types sit in the processing group, while Config and Config_UpdateScript
      ' are in the system-wide group further down. Every line runs in the same pass, so the
      ' heading a line sits under changes only its position in the order, not whether it is
      ' cleared.
      DataLayer.Config_ConveyorMode.CacheItemList.Clear
      DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
      DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear
      DataLayer.ConveyorAsset.CacheItemList.Clear
      DataLayer.ConveyorLane.CacheItemList.Clear
      DataLayer.ConveyorLane_List.CacheItemList.Clear
      DataLayer.DBUser_SimpleList.CacheItemList.Clear
      ' The four DestructionCertificate types each keep a separate cache. Leaving any one out
      ' would let that view keep returning what it held before this call while the others reload.
      DataLayer.DestructionCertificate.CacheItemList.Clear
      DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
      DataLayer.DestructionCertificate_List.CacheItemList.Clear
      DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
      ' Even a type named for validation keeps a cache here. Any result it returns can come from
      ' before this call until this line has run.
      DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
      DataLayer.FileRef_OrphanList.CacheItemList.Clear
      DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear
      DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear
      DataLayer.InvoiceLineType_List.CacheItemList.Clear
      DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear
      DataLayer.Location.CacheItemList.Clear
      DataLayer.ManufactureYear.CacheItemList.Clear
      DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
      DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
      DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
      DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
      DataLayer.MovementType_SimpleList.CacheItemList.Clear
      DataLayer.PickList.CacheItemList.Clear
      DataLayer.PickList_List.CacheItemList.Clear
      DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear
      DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear
      DataLayer.RepatAssetDecision.CacheItemList.Clear
      DataLayer.RepatAssetStatus.CacheItemList.Clear
      ' The SalesOrder types start here. The SalesOrderLine block that follows is the longest run
      ' in the method, with one line for each list, search, report and editor type named after
      ' order lines.
      DataLayer.SalesOrder.CacheItemList.Clear
      DataLayer.SalesOrder_Add.CacheItemList.Clear
      DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear
      DataLayer.SalesOrder_List.CacheItemList.Clear
      DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear
      DataLayer.SalesOrder_Report.CacheItemList.Clear
      DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
      DataLayer.SalesOrder_Search.CacheItemList.Clear
      ' Types are matched here only by their exact name. A Web, Summary or Simple counterpart of
      ' an existing list is a different type with its own cache, so each needs its own line in
      ' this alphabetical run.
      DataLayer.SalesOrderLine.CacheItemList.Clear
      DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
      DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
      DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
      DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
      DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
      DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
      DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
      DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
      DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
      DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
      DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
      DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
      DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
      DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
      DataLayer.SalesOrderLine_List.CacheItemList.Clear
      DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
      DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
      DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
      DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
      DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
      DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
      DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
      DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
      DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
      DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
      DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
      DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
      DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
      DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
      ' The SalesOrderLoad types are cleared separately from SalesOrder and SalesOrderLine.
      ' Clearing either of those does not empty these load lists.
      DataLayer.SalesOrderLoad.CacheItemList.Clear
      DataLayer.SalesOrderLoad_List.CacheItemList.Clear
      DataLayer.SalesOrderLoad_Search.CacheItemList.Clear
      DataLayer.SalesOrderStatus.CacheItemList.Clear
      DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
      DataLayer.SalesOrderType.CacheItemList.Clear
      DataLayer.ServiceType.CacheItemList.Clear
      DataLayer.ServiceType_All.CacheItemList.Clear
      ' The stock location types include suggestion lists. Without these lines, a suggested cage
      ' or pallet read before the call could still be returned afterwards.
      DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
      DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
      DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
      DataLayer.StockLocation_ItemList.CacheItemList.Clear
      DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
      DataLayer.StockLocation_StockCage.CacheItemList.Clear
      DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
      DataLayer.StockLocation_StockCageList.CacheItemList.Clear
      DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
      DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
      DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
      DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
      DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
      DataLayer.StockLocation_Summary.CacheItemList.Clear
      ' The stocktake asset and item lists are the last record lists in this group, just before
      ' the VATRate lookup.
      DataLayer.StocktakeAsset.CacheItemList.Clear
      DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
      DataLayer.StocktakeAsset_WebList.CacheItemList.Clear
      DataLayer.StocktakeItem_FullList.CacheItemList.Clear
      ' The processing group ends with VATRate. No lock is taken anywhere in the method, so a read
      ' on another thread during the pass can find earlier lists already empty and later ones
      ' still filled.
      DataLayer.VATRate.CacheItemList.Clear

      'not processing items:
      DataLayer.DBSecurityGroup.CacheItemList.Clear
      ' These user and security lists are dropped in the same pass as the processing lists. A
      ' signing therefore also forces user, option and permission data to be read again.
      DataLayer.DBUser.CacheItemList.Clear
      ' DBUser_DALSecurity, DBUserRoleSecurity_List and Permissions are emptied alongside the
      ' plain user lists. Their next reads therefore reload as well.
      DataLayer.DBUser_DALSecurity.CacheItemList.Clear
      ' Each pending-email flag type is cached apart. All three Is...Pending lines are needed for
      ' those flags to be read again.
      DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
      DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
      DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
      DataLayer.DBUser_List.CacheItemList.Clear
      DataLayer.DBUser_Options.CacheItemList.Clear
      DataLayer.DBUser_SQLServerList.CacheItemList.Clear
      DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
      DataLayer.Permissions.CacheItemList.Clear
      ' The two SQLUser lists are separate types. Clearing the DBUser_SQLServerList above does not
      ' empty either of them.
      DataLayer.SQLUser_Invalid.CacheItemList.Clear
      DataLayer.SQLUser_Missing.CacheItemList.Clear
      ' UnauthorisedSession closes the user and security group. The system-wide lines below run
      ' only if every Clear above has returned without throwing.
      DataLayer.UnauthorisedSession.CacheItemList.Clear

      'system wide
      DataLayer.Config.CacheItemList.Clear
      ' Configuration, schedule and error-log lists are shared by every part of the system, not
      ' only the signing process. Clearing them here makes all users reload them after each
      ' signing.
      DataLayer.Config_UpdateScript.CacheItemList.Clear
      ' The schedule and job lists are cleared with the configuration lists. Their next reads
      ' reload even though this pass has nothing to do with scheduling.
      DataLayer.DBSchedule.CacheItemList.Clear
      DataLayer.DBScheduleJob.CacheItemList.Clear
      DataLayer.DBScheduler_List.CacheItemList.Clear
      ' The error-log lists are emptied too, so alert text and timeout summaries are rebuilt from
      ' the source on their next read.
      DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
      DataLayer.ErrorLog_Summary.CacheItemList.Clear
      ' WebsiteAction is the last list cleared. The method returns nothing and loads nothing
      ' itself, so each cache stays empty until a later read of its own type.
      DataLayer.WebsiteAction.CacheItemList.Clear

    End Sub

  End Class

End Namespace
