' Empties the in-memory cache lists held by a long run of data-layer classes under
' GALROREN.Common.Helpers.APSV.DataLayer. Its single shared method takes no arguments and calls
' Clear on each class's shared CacheItemList in turn. The lists cover assets, sales orders and
' their lines, stock locations, users, security, configuration, schedules and error logs. Each
' list is reached through its type name rather than an instance, so the clearing acts on state
' shared by every caller in the application domain. Nothing here requires a call order, and the
' method can be called at any time.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Config_ConveyorModeID

''' <summary>
''' Holds no state of its own and only exposes the shared method below, so callers invoke it through
''' the class name without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears the caches one after another with no locking or error handling. If any Clear call
    ''' throws, the exception reaches the caller: the lists above the failing line are already
    ''' empty, and every list after it keeps its entries. Calling it twice in a row does nothing
    ''' more than calling it once. Despite the name, the calls go beyond process data into user,
    ''' security, configuration, scheduler and error-log caches.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' The asset caches come first: the base Asset class, then its underscore-suffixed list,
        ' search, export, stock-cage and web variants. The check-in, pre-check-in, status and
        ' storage caches follow. Each variant is named and cleared explicitly, so clearing Asset
        ' alone is not relied on to empty the others.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetMatchType.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        ' Client pricing and client invoice-line caches, including the asset-activity and summary
        ' views of invoice lines.
        GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
        ' The conveyor configuration caches. The conveyor asset and lane caches come a few lines
        ' below, after the invoice-recipient contact list.
        GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorAsset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLane.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLane_List.CacheItemList.Clear()
        ' DBUser_SimpleList is cleared here among the D names, apart from the other DBUser caches
        ' near the end. Anyone adding or removing a DBUser cache should check both places so that
        ' no entry is missed or doubled.
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
        ' The invoice line type, location and manufacture-year caches.
        GALROREN.Common.Helpers.APSV.DataLayer.InvoiceLineType_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.CacheItemList.Clear()
        ' Movement lists for check-ins moved from the conveyor and for processed dispatch orders,
        ' each in a plain and a web variant, then the movement-type list.
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.MovementType_SimpleList.CacheItemList.Clear()
        ' The pick-list caches, then the repatriation caches for recipients, decisions and
        ' statuses.
        GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetStatus.CacheItemList.Clear()
        ' Sales-order header caches, from SalesOrder_Add through the report, load-list and search
        ' views. The order-line caches come next.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' The SalesOrderLine block runs down to the web audit trail below. Its lookups by asset,
        ' dispatch load and dispatch order are separate caches, and each is cleared on its own
        ' line.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        ' Foreign-asset order-line lists at each stage: confirmed, decision in progress, decision
        ' review, dispatch or destruction, and pending, along with their summary variants.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        ' Operative-facing order-line lists and their subtotal and total summaries.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        ' Repatriation order-line lists. They mirror the foreign-asset stages above: action,
        ' decision in progress, review and dispatch or destruction.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' The sales-order load, status, transfer-line and type caches, then both service-type
        ' caches.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderStatus.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceType.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceType_All.CacheItemList.Clear()
        ' The StockLocation block runs down to the summary below. It holds the check-in area,
        ' delivery pallet, handling-unit, stock-cage and suggested-location caches. The suggested
        ' cage by asset and the suggested cage for check-in are separate entries.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        ' The stocktake asset and item caches, then the VAT rate cache, the last entry before the
        ' user and security block.
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.VATRate.CacheItemList.Clear()
        ' The next block of user, security group, permission, SQL user and session caches stands
        ' apart from the sequence above. VATRate comes just before it.
        GALROREN.Common.Helpers.APSV.DataLayer.DBSecurityGroup.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
        ' The DBUser caches whose names begin with Is and end in Pending are cleared along with
        ' the user lists. A later read of any of them finds no cached entry from before this call.
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_Options.CacheItemList.Clear()
        ' DBUser_SQLServerList, the two SQLUser caches and UnauthorisedSession are cleared
        ' alongside the application user lists, not in a separate step.
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        ' The last block holds the configuration, update-script, scheduler, error-log and
        ' website-action caches. Config here is a different class from Config_ConveyorMode above,
        ' and each has its own line.
        GALROREN.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBSchedule.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear()
        ' WebsiteAction is the last cache cleared. Nothing here walks the data layer to find
        ' caches, so a new cache class is left untouched by this method until a line for it is
        ' added to this list.
        GALROREN.Common.Helpers.APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

    End Sub

End Class

End Namespace
