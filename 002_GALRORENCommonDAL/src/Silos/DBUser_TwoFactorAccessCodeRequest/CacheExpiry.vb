' Empties the cached item lists held by a long series of data-layer entries, so nothing those
' entries held before the call is left in those lists afterwards. A single shared method reaches
' each entry's CacheItemList through the type path alone, with no instance or argument, and calls
' Clear on it, one line per entry. The entries fall into three runs: operational records with
' their list, search, report and editor views; then user, role, permission and security entries;
' then the scheduled-job and website-action entries. No call reads the result of another, so the
' order matters only when one of them throws.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.DBUser_TwoFactorAccessCodeRequest
''' <summary>
''' Holds no state of its own and its only member is Shared, so callers use it through the class
''' name without creating an instance.
''' </summary>
Public Class CacheExpiry

#Region " Process Related Cache Expiry Methods "

	''' <summary>
	''' Takes no input and returns nothing, so it always clears the same fixed set of lists whatever
	''' the caller's context. The calls run in sequence with no Try block, so an exception from any
	''' Clear ends the sub at that line and leaves every list further down still populated. An entry
	''' that exists in DataLayer but has no line here is never emptied by this call.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		' A base entry and each of its suffixed views (_List, _Search, _Export, _Web and so on)
		' are cleared on separate lines, not through the base entry, so every view must be listed
		' here explicitly to be emptied.
		DataLayer.Asset.CacheItemList.Clear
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
		' Related entries whose names lack the underscore, such as AssetEvent, AssetServiceItem or
		' AssetStorage, are separate entries with their own lines and their own variants below.
		DataLayer.AssetEvent.CacheItemList.Clear
		DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
		DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
		DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
		DataLayer.AssetServiceFile.CacheItemList.Clear
		DataLayer.AssetServiceItem.CacheItemList.Clear
		DataLayer.AssetServiceItem_List.CacheItemList.Clear
		DataLayer.AssetStatus.CacheItemList.Clear
		DataLayer.AssetStorage.CacheItemList.Clear
		DataLayer.AssetStorage_List.CacheItemList.Clear
		DataLayer.AssetStorage_ReportList.CacheItemList.Clear
		DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
		DataLayer.AssetType.CacheItemList.Clear
		' Client entries, covering assets, models, invoices and their email, file, group, line and
		' query views, and price items and reviews, are emptied in the same pass as the asset
		' entries, so none of them keeps items cached before this call.
		DataLayer.ClientAsset.CacheItemList.Clear
		DataLayer.ClientAssetModel.CacheItemList.Clear
		DataLayer.ClientAssetType_List.CacheItemList.Clear
		DataLayer.ClientInvoice.CacheItemList.Clear
		DataLayer.ClientInvoice_EmailList.CacheItemList.Clear
		DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear
		DataLayer.ClientInvoice_List.CacheItemList.Clear
		DataLayer.ClientInvoice_Search.CacheItemList.Clear
		DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear
		DataLayer.ClientInvoice_Web.CacheItemList.Clear
		DataLayer.ClientInvoiceEmail.CacheItemList.Clear
		DataLayer.ClientInvoiceFile.CacheItemList.Clear
		DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear
		DataLayer.ClientInvoiceGroup.CacheItemList.Clear
		DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
		DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
		DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear
		DataLayer.ClientInvoiceQuery.CacheItemList.Clear
		DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear
		DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear
		DataLayer.ClientPrice_List.CacheItemList.Clear
		DataLayer.ClientPriceItem.CacheItemList.Clear
		DataLayer.ClientPriceReview.CacheItemList.Clear
		DataLayer.ClientPriceReview_List.CacheItemList.Clear
		DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear
		DataLayer.ConveyorLaneOwnerClient.CacheItemList.Clear
		' DBUser_SimpleList sits in the operational run rather than with the other DBUser entries
		' lower down; it is still cleared in this same call, so its position changes only how far
		' the sub gets before it, should an earlier Clear throw.
		DataLayer.DBUser_SimpleList.CacheItemList.Clear
		DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear
		DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear
		DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear
		DataLayer.DestructionCertificate.CacheItemList.Clear
		DataLayer.DestructionCertificate_List.CacheItemList.Clear
		DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
		' Dispatch loads, dispatch orders and their asset-type, file and stock-location views are
		' all cleared here, including the variants keyed by another record such as
		' DispatchOrder_ByDispatchLoadID.
		DataLayer.DispatchLoad.CacheItemList.Clear
		DataLayer.DispatchLoad_List.CacheItemList.Clear
		DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
		DataLayer.DispatchLoadOrder.CacheItemList.Clear
		DataLayer.DispatchOrder.CacheItemList.Clear
		DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
		DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
		DataLayer.DispatchOrder_List.CacheItemList.Clear
		DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
		DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
		DataLayer.DispatchOrderAssetType.CacheItemList.Clear
		DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear
		DataLayer.DispatchOrderFile.CacheItemList.Clear
		DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
		DataLayer.FileRef.CacheItemList.Clear
		DataLayer.Haulier.CacheItemList.Clear
		DataLayer.Movement_AssetList.CacheItemList.Clear
		DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
		DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
		DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
		DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
		DataLayer.Movement_List.CacheItemList.Clear
		DataLayer.Movement_ReportList.CacheItemList.Clear
		DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
		DataLayer.Movement_StocktakeList.CacheItemList.Clear
		DataLayer.NominalCode.CacheItemList.Clear
		DataLayer.PickList.CacheItemList.Clear
		DataLayer.PickList_List.CacheItemList.Clear
		DataLayer.PickListItem.CacheItemList.Clear
		DataLayer.PickListItem_List.CacheItemList.Clear
		DataLayer.RepatAssetAction.CacheItemList.Clear
		DataLayer.RepatAssetAction_List.CacheItemList.Clear
		DataLayer.RepatAssetActionFile.CacheItemList.Clear
		DataLayer.ReportFile.CacheItemList.Clear
		DataLayer.ReportFile_Pending.CacheItemList.Clear
		DataLayer.ReturnReason.CacheItemList.Clear
		' Sales order, sales order line and sales order load entries make up the longest block;
		' every per-purpose line view, from check-in and conveyor lists to foreign-asset,
		' destruction, repatriation and audit-trail views, has its own line and is emptied
		' independently of the base SalesOrderLine entry.
		DataLayer.SalesOrder.CacheItemList.Clear
		DataLayer.SalesOrder_Add.CacheItemList.Clear
		DataLayer.SalesOrder_List.CacheItemList.Clear
		DataLayer.SalesOrder_Report.CacheItemList.Clear
		DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
		DataLayer.SalesOrder_Search.CacheItemList.Clear
		DataLayer.SalesOrderAssetType_List.CacheItemList.Clear
		DataLayer.SalesOrderFile.CacheItemList.Clear
		DataLayer.SalesOrderLine.CacheItemList.Clear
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
		DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
		DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
		DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
		DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
		DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
		DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
		DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
		DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
		DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
		DataLayer.SalesOrderLineFile.CacheItemList.Clear
		DataLayer.SalesOrderLoad.CacheItemList.Clear
		DataLayer.SalesOrderLoad_List.CacheItemList.Clear
		DataLayer.SalesOrderLoad_Search.CacheItemList.Clear
		DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
		DataLayer.ServiceContract.CacheItemList.Clear
		DataLayer.ServiceContract_List.CacheItemList.Clear
		DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
		DataLayer.ServiceContractFile.CacheItemList.Clear
		DataLayer.ServiceContractItem_List.CacheItemList.Clear
		' Stock location entries cover dispatch pallets, dispatch layers, handling units, stock
		' cages, stock layers and the suggested-location views; the movement entries that follow
		' are separate entries and are cleared on their own lines.
		DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
		DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
		DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
		DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
		DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
		DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
		DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
		DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
		DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
		DataLayer.StockLocation_ItemList.CacheItemList.Clear
		DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
		DataLayer.StockLocation_StockCage.CacheItemList.Clear
		DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
		DataLayer.StockLocation_StockCageList.CacheItemList.Clear
		DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
		DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
		DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
		DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
		DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
		DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
		DataLayer.StockLocation_Summary.CacheItemList.Clear
		DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
		DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
		DataLayer.StockLocationMovement_List.CacheItemList.Clear
		DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
		DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
		DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
		' Stocktake asset, item and stock-location entries, including the count views, are cleared
		' together with the movement stocktake lists above, so none of these lists still holds
		' items cached before this call.
		DataLayer.StocktakeAsset.CacheItemList.Clear
		DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
		DataLayer.StocktakeAssetAudit.CacheItemList.Clear
		DataLayer.StocktakeItem.CacheItemList.Clear
		DataLayer.StocktakeItem_FullList.CacheItemList.Clear
		DataLayer.StocktakeStockLocation.CacheItemList.Clear
		DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
		DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
		DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear
		DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
		DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
		DataLayer.TemplateFile.CacheItemList.Clear
		' VATRate closes the first run; reference-style entries such as VATRate, NominalCode,
		' ReturnReason and AssetStatus are emptied alongside the transactional ones, so no entry
		' in this run is exempt because of its kind.
		DataLayer.VATRate.CacheItemList.Clear

		' The security run starts here: user, options, pending-email flags, SQL Server users,
		' permissions, role security, row security and unauthorised sessions. Because it is part
		' of the same sub, any call to clear process-related cache also discards what these
		' security entries had cached.
		DataLayer.DBUser.CacheItemList.Clear
		DataLayer.DBUser_DALSecurity.CacheItemList.Clear
		DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
		DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
		DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
		DataLayer.DBUser_List.CacheItemList.Clear
		DataLayer.DBUser_Options.CacheItemList.Clear
		DataLayer.DBUser_SQLServerList.CacheItemList.Clear
		DataLayer.DBUserPermission.CacheItemList.Clear
		DataLayer.DBUserRoleSecurity.CacheItemList.Clear
		DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
		DataLayer.Permissions.CacheItemList.Clear
		DataLayer.Permissions_Web.CacheItemList.Clear
		DataLayer.RowSecurity.CacheItemList.Clear
		' Both SQLUser lists are cleared in the same call as the DBUser_SQLServerList entry above,
		' so none of the three keeps items cached before it.
		DataLayer.SQLUser_Invalid.CacheItemList.Clear
		DataLayer.SQLUser_Missing.CacheItemList.Clear
		DataLayer.UnauthorisedSession.CacheItemList.Clear

		' DBScheduleJob and WebsiteAction stand apart from both runs and are cleared last, which
		' means they are the entries left populated if any earlier Clear throws.
		DataLayer.DBScheduleJob.CacheItemList.Clear
		DataLayer.WebsiteAction.CacheItemList.Clear

	End Sub

#End Region

End Class
End Namespace
