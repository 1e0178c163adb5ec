' Empties a fixed set of cached query results held under the APSV data layer in one shared,
' parameterless call. The single method works through a hard-coded list of data-layer types and
' calls Clear on each one's CacheItemList in source order. It takes no input, returns nothing and
' never inspects what the lists hold. The class keeps no state of its own; every effect lands on
' caches reached through those type names, so other code reading them sees the change. Caches not
' named in the list are left as they are, and nothing here reloads the data that was cleared.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_Cancel
	''' <summary>
	''' Holds only a Shared method and no fields, so there is nothing to construct or initialise;
	''' callers invoke CacheExpiry.ExpireProcessRelatedCache() directly on the type.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' The clears run one after another with no Try/Catch, so an exception from any Clear stops
		''' the method on that line. Lists above it are already emptied, and lists below it keep
		''' their entries because their Clear never runs. The method takes no lock of its own, so
		''' code on another thread reading these caches while it runs can see some lists cleared and
		''' others not yet cleared.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			' Each type is written out in full from Global so lookup starts at the root namespace
			' rather than at the enclosing Silos.SalesOrder_Cancel namespace or the imported
			' DAL.Helpers namespace. Without it, a GALROREN name nested in either could bind
			' first. Entries appear in alphabetical order of type name, so a new cache belongs at
			' its sorted position; any cache left off this list is simply not cleared by this
			' method.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
			' The Asset entries cover the single-asset cache plus many list, search, export,
			' editor and web variants. The method does not rely on clearing one variant to empty
			' another, so each variant needs its own line here.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
			' The sort treats the underscore as lower than a letter, which is why every Asset_
			' name comes before the AssetCheckIn names. For example, Asset_WebList sorts ahead of
			' AssetCheckIn_ByUniqueIdentifier because '_' is lower than 'c'; follow the same rule
			' when inserting a new name.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
			' Decision-in-progress caches come in Foreign and Repat forms for AssetModel here, for
			' AssetType below and for SalesOrderLine further down. Each form is a separate line,
			' so a change to one leaves the other untouched.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
			' The pre-check-in item caches cover the export, full, search and summary views, and
			' each is emptied on its own.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
			' Service file and service item caches are cleared here, separately from
			' SalesOrderLine_AssetServiceItem, which has its own line in the SalesOrderLine block.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
			' Current asset status and the asset storage list, report and summary caches follow,
			' including both summary forms (AssetStorage_Summary_ReportList and
			' AssetStorage_SummaryList).
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
			' The client invoice block covers the invoice itself, its email, web, search and
			' statement views, invoice groups, invoice lines and pending summary lines. All of
			' them are cleared in the same pass as the asset and sales order caches.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
			' ClientSIMIMEI sorts here among the C names, while SIMIMEI_RecoveryList sits much
			' further down among the S names. Searching for the shared word finds both.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
			' The destruction certificate asset, list and web list caches are cleared one after
			' another.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
			' DispatchOrder_StockCageValidate sorts before the DispatchOrderStockLocation names
			' for the same underscore-before-letter reason noted earlier.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
			' The movement caches cover asset, conveyor check-in, dispatch order, pallet, report,
			' stock cage and stocktake views. Where both a desktop-style list and a WebList exist,
			' both are listed and cleared.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
			' These are single entries that fall between the D and S names.
			' RepatAssetAction_ValidImport is separated from UndoRepatAssetAction_ValidImport at
			' the end only by alphabetical position.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
			' SalesOrder_Add is cleared along with the read, list, report and search caches for
			' sales orders, so it is emptied in the same pass even though its name differs in
			' kind.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
			' The SalesOrderLine block is the longest run in the list and stays within the same
			' sort rule. Its _ReportList entries are scattered through it by position rather than
			' grouped together, so scan the whole range before concluding a report cache is
			' absent.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
			' CheckedInList sorts before CheckInChangeList because the sort compares "checke" with
			' "checki", and 'e' comes before 'i'.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
			' Each warranty outcome has its own failed report cache: in, non, out and unknown. A
			' further outcome would need a further line.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
			' The foreign asset caches cover action text, confirmed, decision, review,
			' dispatch-destruction and pending views, including separate summary forms.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidImport.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
			' The operative caches hold destruction and processing lists and two summary levels,
			' sub-total and total. Both summary levels are cleared.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
			' The processing caches cover photos, completion reports, destruction, foreign asset
			' decisions, search, stocktake assets and summaries.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
			' The repatriation caches include owner email, action list and text, decision, review,
			' dispatch-destruction, transfer and summary views. RepatList sorts before
			' Repatriated_ReportList because 'l' comes before 'r'.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
			' The service contract identifier and transfer list on sales order lines are cleared
			' here, separately from the ServiceContract caches further down.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
			' Validate sorts before ValidImport because the sort compares "valida" with "validi".
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ValidImport.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
			' SalesOrderLineFile follows SalesOrderLine_WebAuditTrail because '_' sorts below 'f'.
			' It closes the SalesOrderLine block.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
			' The sales order load caches and the transfer-line import and list caches are cleared
			' next. InvalidImport and ValidImport are listed separately, so both are emptied.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_InvalidImport.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_ValidImport.CacheItemList.Clear()
			' The service contract caches include a lookup by sales order alongside the plain,
			' list and simple list forms.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
			' The stock location block covers delivery pallets, dispatch layers and pallets,
			' handling units, items, stock cages, stock layers, suggestions, the summary and
			' validation. Each has its own line.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
			' The three suggestion caches (dispatch pallet, stock cage by asset and stock cage for
			' check-in) are cleared like the rest, with no special handling.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
			' The stocktake caches cover assets, asset audit, stock locations and the asset count
			' per stock location.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
			Global.GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
			' This is the final clear. If the method reaches the end without an exception, Clear
			' has been called on every list named above, and control returns to the caller with no
			' result to report.
			Global.GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
		End Sub

	End Class

End Namespace
