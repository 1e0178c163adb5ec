' Empties the cached item list of a long, fixed set of APSV.DataLayer types from a single shared
' method that takes no input and returns nothing. The class keeps no state of its own. The only
' state touched is the CacheItemList reached through each type name, which is shared by every
' caller in the process rather than held per instance. The clears run one after another with no
' error handling, so an exception from any one of them leaves every list after it in the method
' still filled.
#Region " Imports "
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
#End Region

Namespace Silos.UndoDispatchApproval_Commit
#Region "Cache Expiry"
''' <summary>
''' Has no fields and only one shared method, so callers never create an instance; they call
''' CacheExpiry.ExpireProcessRelatedCache() directly.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Each statement is an independent Clear on a different type's list, so no dependency between
    ''' them is visible here. Adding or removing a line changes only that one type's cache. With no
    ''' Try block, the first Clear that throws ends the method early.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Lines are grouped by the type-name prefix and kept alphabetical within each group, which
        ' makes it easier to see whether a data-layer type is covered. Any type left off this
        ' method keeps its cached items after the call.
        APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()

        ' The base Asset type and each Asset_ variant are cleared on separate lines. Emptying one
        ' type's CacheItemList does not empty another's, so every variant that should be reset
        ' needs its own line.
        APSV.DataLayer.Asset.CacheItemList.Clear()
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

        ' The two AssetCheckIn types are reset together with the Asset group above. A caller can
        ' never see one of these lists emptied while the Asset lists above are not, unless an
        ' earlier Clear threw.
        APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()

        APSV.DataLayer.AssetEvent.CacheItemList.Clear()

        ' These pairs (AssetModel here, AssetType further down) differ only in the Foreign and
        ' Repat part of the name. Each pair is listed in full because the two lists are separate
        ' objects.
        APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()

        ' All four AssetPreCheckInItem views are cleared, the export, full, search and summary
        ' lists alike. No view of this type keeps entries from before the call.
        APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()

        APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()

        ' The plain AssetServiceItem type and its _List variant each hold their own cache, so both
        ' are cleared even though one name looks like a listing of the other.
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()

        APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()

        ' The report and summary forms of AssetStorage are cleared alongside the plain list. Each
        ' has its own CacheItemList that would otherwise keep its entries.
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

        APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()

        ' Client and ClientInvoiceLine lists are reset here as well. The method makes no
        ' distinction between types holding records and types holding report or export rows; each
        ' is emptied the same way.
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()

        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

        APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()

        ' The two Config_ types are emptied just like the data lists. Anything these types cache
        ' is dropped on every call to this method, not only when the underlying values change.
        APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()

        APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()

        ' The ConveyorOutput base type and its two stock-cage variants are cleared as a set.
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()

        APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()

        ' The DispatchLoad, DispatchLoadOrder and DispatchOrder groups run back to back. Each base
        ' type and every listed variant is emptied separately.
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()

        APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()

        APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()

        ' The DispatchOrderAssetType and DispatchOrderStockLocation lists are cleared next. The
        ' four stock-location variants each need their own call.
        APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()

        APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()

        ' Every Movement_ list named here is emptied, including the web and non-web forms of the
        ' same view. Each form holds a distinct cache.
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

        ' This single-entry group and the RepatAssetAction line below are each one type with one
        ' list, cleared like the rest.
        APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()

        APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()

        ' The SalesOrder base type and its variants are cleared before the much larger
        ' SalesOrderLine group.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()

        ' This is the largest group. Every SalesOrderLine type named from here down to
        ' SalesOrderLine_WebAuditTrail is cleared one by one. Because the lines run in sequence, a
        ' throw partway through leaves the later variants filled while the earlier ones are
        ' already empty.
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
        ' The UndoDispatchApprovalList variant is cleared in its alphabetical place among the
        ' other SalesOrderLine types. Its position is not special.
        APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()

        ' SalesOrderLineFile and SalesOrderTransferLine_List use distinct prefixes, so they sit in
        ' their own groups after the SalesOrderLine block rather than inside it.
        APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()

        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

        ' Four ServiceContract types are emptied, from the base type through the by-sales-order,
        ' list and simple-list variants.
        APSV.DataLayer.ServiceContract.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()

        ' The single SIMIMEI list is cleared like the other one-line groups.
        APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()

        ' Every StockLocation variant listed here is cleared, from delivery pallets and dispatch
        ' pallets through handling units, cages, layers, the suggestion types, Summary and
        ' Validate. None of them shares a list with another.
        APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()

        ' The StockLocationMovement lists are cleared next. Each view (by handling unit, by item,
        ' pick list, report and stocktake) is emptied on its own line.
        APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()

        ' The Stocktake types close the data-driven groups. They cover the assets, their audit,
        ' the stock locations and the asset-count view.
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

        ' The final Clear comes last only because of the alphabetical ordering. Reaching the end
        ' of the method means every listed CacheItemList was cleared without an exception.
        APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
    End Sub

End Class
#End Region
End Namespace
