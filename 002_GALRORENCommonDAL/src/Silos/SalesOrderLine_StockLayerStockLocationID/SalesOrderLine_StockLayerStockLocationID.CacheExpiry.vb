' Calls Clear on the CacheItemList of a long, fixed roster of APSV.DataLayer classes. The roster
' covers assets, check-in, client invoice lines, conveyor output, dispatch, movements, pick lists,
' sales orders and lines, service contracts, stock locations and stocktakes, with the Config class
' cleared last. A single Shared method does all the work, and the class keeps no state of its own.
' Each list is cleared whole, with no key or ID to narrow it, so one call drops every cached
' result these classes hold. Nothing is reloaded here; the method only discards.
Imports GALROREN.Common.DAL.Builder
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Extensions
Imports GALROREN.Common.Classes.Constants
Imports GALROREN.Common.DTO
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Interfaces.DAL
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Silos

Namespace Silos.SalesOrderLine_StockLayerStockLocationID

    ''' <summary>
    ''' Holds no fields and no instance members, so the Shared routine below is its only behaviour
    ''' and no instance needs creating before calling it.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Takes no arguments and returns nothing, so its whole effect is on each CacheItemList.
        ''' Each list is reached through a type name, so it lives at type level and is shared by
        ''' every caller in the process. The calls run one after another with no Try block: if any
        ''' Clear throws, the exception goes to the caller and every list after it, Config included,
        ''' keeps its entries. No lock spans the calls, so the lists are cleared one at a time
        ''' rather than in a single step.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            'Assets
            APSV.DataLayer.Asset.CacheItemList.Clear()
            ' Entries in this block are arranged by name with case ignored. For example,
            ' Asset_DispatchOrderProcessing sorts before AssetCheckIn_ByUniqueIdentifier because,
            ' once folded to lower case, the underscore ranks below the letter c. A new data-layer
            ' class can therefore be slotted in at its sorted place, since nothing in this method
            ' makes one Clear depend on another having run first.
            APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
            APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
            APSV.DataLayer.Asset_Export.CacheItemList.Clear()
            APSV.DataLayer.Asset_List.CacheItemList.Clear()
            APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
            APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
            APSV.DataLayer.Asset_Query.CacheItemList.Clear()
            APSV.DataLayer.Asset_Search.CacheItemList.Clear()
            APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            ' The asset check-in, pre-check-in, service and storage lists are cleared the same way
            ' as the base asset lists above. Whole lists are dropped even if only one asset
            ' changed, because the method is given no asset ID to narrow the work.
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
            APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            ' The Config_ConveyorMode and Config_ConveyorWebDetails lists sit in the sorted block
            ' by their names. Only the plain Config class is held back for its own heading at the
            ' end.
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
            ' The dispatch load, dispatch order and dispatch-order stock-location lists follow in
            ' sorted order. Each is emptied entirely rather than by load or order, for the same
            ' reason as every other line: the routine receives no identifier.
            APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
            APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
            ' The movement lists, covering asset, check-in, dispatch, report and stocktake
            ' movement views, are cleared here in the same case-ignoring name order as the rest of
            ' the block.
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Movement_List.CacheItemList.Clear()
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.PickList.CacheItemList.Clear()
            APSV.DataLayer.PickList_List.CacheItemList.Clear()
            APSV.DataLayer.PickListItem.CacheItemList.Clear()
            APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
            APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            ' The sales-order lists start here, and SalesOrder_Add's list is cleared along with
            ' the read-side ones. The SalesOrderLine family that follows, SalesOrderLine through
            ' SalesOrderLine_WebAuditTrail, makes up 75 of the 228 Clear calls in the method.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' Within the SalesOrderLine family, names that share a longer stem stay together under
            ' the case-ignoring order. For example, SalesOrderLine_RepatList comes before
            ' SalesOrderLine_Repatriated_ReportList because l ranks below r. Keep new
            ' SalesOrderLine_ entries in that order so the block stays searchable by name.
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            ' SalesOrderLineFile comes after the SalesOrderLine_ entries. Once case is ignored,
            ' the underscore in SalesOrderLine_ ranks below the f of SalesOrderLineFile, so the
            ' underscore names sort first.
            APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' The service-contract lists are cleared whole here, like the others; none is filtered
            ' to a particular sales order, even the BySalesOrderID one.
            APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' The StockLocation_ entries all come before the StockLocationMovement_ ones further
            ' down. Under the case-ignoring order, the underscore after StockLocation ranks below
            ' the letter m.
            APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' The stocktake names mix StockTake and Stocktake. Visual Basic resolves identifiers
            ' without regard to case, so each call binds to its declared class whatever casing is
            ' written here. The sorted order likewise treats both as one prefix: StockTake,
            ' Stocktake_List, StockTake_Simple, Stocktake_SimpleList, then StocktakeAsset.
            APSV.DataLayer.StockTake.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
            APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
            APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
            ' This is the last entry of the sorted block. Anything added to the block lands before
            ' the Config clear, which stays the final call, so Config's list is cleared only after
            ' every other list in the roster has been.
            APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

            'Config
            APSV.DataLayer.Config.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
