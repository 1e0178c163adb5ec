' Empties the cached item lists of a fixed set of APSV data layer classes in one shared call. The
' set covers addresses, assets, asset storage, client invoice lines, conveyor configuration and
' output, dispatch loads and orders, movements, sales orders and lines, stock locations, stock
' location movements and stocktakes. The class keeps no state of its own. The only state it
' touches is the CacheItemList reached through each data layer type, and the clears run one after
' another in the order written.
Imports GALROREN.Common.DAL.Helpers
Imports APSVDataLayer = GALROREN.Common.Helpers.APSV.DataLayer

Namespace Silos.DispatchOrder_CalcTotals

	''' <summary>
	''' Has no fields or constructor logic, and its single member is Shared, so callers use it
	''' through the class name without creating an object.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Clear the Cache for all Cache based Silos that use this Silo 
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			
			' Every clear is an unconditional statement with no lock, check or error handling
			' around it. If any one call throws, the sub ends there and every list after that
			' point keeps its entries. The calls are sorted alphabetically by data layer name, and
			' putting a new data layer in its sorted place keeps the list easy to compare against
			' the data layers it is meant to cover.
			APSVDataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
			' Each Asset variant (editor, export, query, search, stock cage, stocktake and web
			' forms) has its own CacheItemList. Each one is cleared by a separate statement, so
			' adding a new variant means adding another line here.
			APSVDataLayer.Asset.CacheItemList.Clear()
			APSVDataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
			APSVDataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
			APSVDataLayer.Asset_Editor.CacheItemList.Clear()
			APSVDataLayer.Asset_Export.CacheItemList.Clear()
			APSVDataLayer.Asset_List.CacheItemList.Clear()
			APSVDataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
			APSVDataLayer.Asset_OverviewList.CacheItemList.Clear()
			APSVDataLayer.Asset_Query.CacheItemList.Clear()
			APSVDataLayer.Asset_Search.CacheItemList.Clear()
			APSVDataLayer.Asset_StockCageList.CacheItemList.Clear()
			APSVDataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
			APSVDataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
			APSVDataLayer.Asset_Web.CacheItemList.Clear()
			APSVDataLayer.Asset_WebList.CacheItemList.Clear()
			APSVDataLayer.AssetEvent.CacheItemList.Clear()
			' The AssetStorage lists, including the summary report, are cleared alongside the
			' asset lists above.
			APSVDataLayer.AssetStorage_List.CacheItemList.Clear()
			APSVDataLayer.AssetStorage_ReportList.CacheItemList.Clear()
			APSVDataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
			APSVDataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
			' All ClientInvoiceLine views are emptied here, covering the base list and the asset
			' activity, cost plus transport, export and report forms.
			APSVDataLayer.ClientInvoiceLine.CacheItemList.Clear()
			APSVDataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
			APSVDataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
			APSVDataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
			APSVDataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
			' Conveyor configuration and conveyor output lists, including the two variants keyed
			' by stock cage location, are emptied together in this group.
			APSVDataLayer.Config_ConveyorMode.CacheItemList.Clear()
			APSVDataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
			APSVDataLayer.ConveyorOutput.CacheItemList.Clear()
			APSVDataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
			APSVDataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
			APSVDataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
			' Dispatch load, dispatch order, order asset type and order stock location lists all
			' sit in this block. They cover the lookups by dispatch load as well as the simple,
			' list and stock cage forms.
			APSVDataLayer.DispatchLoad_List.CacheItemList.Clear()
			APSVDataLayer.DispatchLoadOrder.CacheItemList.Clear()
			APSVDataLayer.DispatchOrder.CacheItemList.Clear()
			APSVDataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
			APSVDataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
			APSVDataLayer.DispatchOrder_List.CacheItemList.Clear()
			APSVDataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
			APSVDataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
			APSVDataLayer.DispatchOrderAssetType.CacheItemList.Clear()
			APSVDataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
			APSVDataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
			APSVDataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
			APSVDataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
			APSVDataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
			' Every Movement list variant is emptied here, from the processed dispatch order list
			' through the report and stocktake lists.
			APSVDataLayer.Movement_AssetList.CacheItemList.Clear()
			APSVDataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
			APSVDataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
			APSVDataLayer.Movement_List.CacheItemList.Clear()
			APSVDataLayer.Movement_ReportList.CacheItemList.Clear()
			APSVDataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
			APSVDataLayer.Movement_StocktakeList.CacheItemList.Clear()
			APSVDataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
			' SalesOrder lists come before the SalesOrderLine lists only because of the
			' alphabetical ordering; nothing in this sub depends on which runs first.
			APSVDataLayer.SalesOrder.CacheItemList.Clear()
			APSVDataLayer.SalesOrder_Add.CacheItemList.Clear()
			APSVDataLayer.SalesOrder_List.CacheItemList.Clear()
			APSVDataLayer.SalesOrder_Report.CacheItemList.Clear()
			APSVDataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
			APSVDataLayer.SalesOrder_Search.CacheItemList.Clear()
			' SalesOrderLine has the largest group of cached variants, covering check-in,
			' destruction, foreign asset decision, operative, processing, repatriation, service
			' contract and report lists. Each variant is a separate list and needs its own Clear
			' call.
			APSVDataLayer.SalesOrderLine.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_List.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
			APSVDataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
			APSVDataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
			' Dispatch pallet, item and summary lists for stock locations are cleared here,
			' including the suggested pallet and the label lists.
			APSVDataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
			APSVDataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
			APSVDataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
			APSVDataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
			APSVDataLayer.StockLocation_ItemList.CacheItemList.Clear()
			APSVDataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
			APSVDataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
			APSVDataLayer.StockLocation_Summary.CacheItemList.Clear()
			' StockLocationMovement lists are a separate set from the Movement lists above, so
			' each is cleared separately here.
			APSVDataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
			APSVDataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
			APSVDataLayer.StockLocationMovement_List.CacheItemList.Clear()
			APSVDataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
			APSVDataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
			APSVDataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
			' The stocktake lists end the sequence. Once this last clear returns without an
			' exception, every list named in this sub has been emptied.
			APSVDataLayer.StocktakeAsset.CacheItemList.Clear()
			APSVDataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
			APSVDataLayer.StocktakeAssetAudit.CacheItemList.Clear()
			APSVDataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
