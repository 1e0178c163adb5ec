Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.Asset
Imports GALROREN.Common.DAL.Silos.Asset_DispatchOrderProcessing
Imports GALROREN.Common.DAL.Silos.Asset_DispatchPalletList
Imports GALROREN.Common.DAL.Silos.Asset_Editor
Imports GALROREN.Common.DAL.Silos.Asset_Export
Imports GALROREN.Common.DAL.Silos.Asset_List
Imports GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID
Imports GALROREN.Common.DAL.Silos.Asset_OverviewList
Imports GALROREN.Common.DAL.Silos.Asset_Query
Imports GALROREN.Common.DAL.Silos.Asset_Search
Imports GALROREN.Common.DAL.Silos.Asset_SimpleSearch
Imports GALROREN.Common.DAL.Silos.Asset_StockCageList
Imports GALROREN.Common.DAL.Silos.Asset_StockTakeSearch
Imports GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch
Imports GALROREN.Common.DAL.Silos.Asset_Web
Imports GALROREN.Common.DAL.Silos.Asset_WebList
Imports GALROREN.Common.DAL.Silos.AssetCheckIn_ByUniqueIdentifier
Imports GALROREN.Common.DAL.Silos.AssetCheckIn_List
Imports GALROREN.Common.DAL.Silos.AssetEvent
Imports GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract
Imports GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress
Imports GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_Search
Imports GALROREN.Common.DAL.Silos.AssetPreCheckInItem_SummaryList
Imports GALROREN.Common.DAL.Silos.AssetServiceFile
Imports GALROREN.Common.DAL.Silos.AssetServiceItem
Imports GALROREN.Common.DAL.Silos.AssetServiceItem_List
Imports GALROREN.Common.DAL.Silos.AssetStatus_CurrentList
Imports GALROREN.Common.DAL.Silos.AssetStorage_List
Imports GALROREN.Common.DAL.Silos.AssetStorage_ReportList
Imports GALROREN.Common.DAL.Silos.AssetStorage_Summary_ReportList
Imports GALROREN.Common.DAL.Silos.AssetStorage_SummaryList
Imports GALROREN.Common.DAL.Silos.AssetType_ForeignAssetDecisionInProgress
Imports GALROREN.Common.DAL.Silos.AssetType_RepatAssetDecisionInProgress
Imports GALROREN.Common.DAL.Silos.Client
Imports GALROREN.Common.DAL.Silos.Client_List
Imports GALROREN.Common.DAL.Silos.Client_OwnerList
Imports GALROREN.Common.DAL.Silos.Client_SimpleList
Imports GALROREN.Common.DAL.Silos.ClientInvoiceLine
Imports GALROREN.Common.DAL.Silos.ClientInvoiceLine_AssetActivity
Imports GALROREN.Common.DAL.Silos.ClientInvoiceLine_ExportList
Imports GALROREN.Common.DAL.Silos.ClientInvoiceLine_ReportList
Imports GALROREN.Common.DAL.Silos.ClientSIMIMEI
Imports GALROREN.Common.DAL.Silos.ConsignmentClient_RepatAssetDecisionInProgress
Imports GALROREN.Common.DAL.Silos.ConveyorOutput
Imports GALROREN.Common.DAL.Silos.ConveyorOutput_ByStockCageStockLocationID
Imports GALROREN.Common.DAL.Silos.ConveyorOutput_StockCageStockLocationName
Imports GALROREN.Common.DAL.Silos.DestructionCertificate_AssetList
Imports GALROREN.Common.DAL.Silos.DestructionCertificate_List
Imports GALROREN.Common.DAL.Silos.DestructionCertificate_WebList
Imports GALROREN.Common.DAL.Silos.DispatchLoad
Imports GALROREN.Common.DAL.Silos.DispatchLoad_List
Imports GALROREN.Common.DAL.Silos.DispatchLoad_SimpleList
Imports GALROREN.Common.DAL.Silos.DispatchOrder_ByDispatchLoadID
Imports GALROREN.Common.DAL.Silos.DispatchOrder_DispatchList
Imports GALROREN.Common.DAL.Silos.DispatchOrder_StockCageValidate
Imports GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_LayerList
Imports GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_List
Imports GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageFullList
Imports GALROREN.Common.DAL.Silos.DispatchOrderStockLocation_StockCageList
Imports GALROREN.Common.DAL.Silos.FailureCategory_ByServiceItem
Imports GALROREN.Common.DAL.Silos.FileRef_OrphanList
Imports GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel
Imports GALROREN.Common.DAL.Silos.ModelGroup
Imports GALROREN.Common.DAL.Silos.ModelGroup_SimpleList
Imports GALROREN.Common.DAL.Silos.ModelGroupItem
Imports GALROREN.Common.DAL.Silos.Movement_AssetList
Imports GALROREN.Common.DAL.Silos.Movement_CheckInMovedFromConveyorList
Imports GALROREN.Common.DAL.Silos.Movement_CheckInMovedFromConveyorWebList
Imports GALROREN.Common.DAL.Silos.Movement_DispatchOrderProcessedList
Imports GALROREN.Common.DAL.Silos.Movement_DispatchOrderProcessedWebList
Imports GALROREN.Common.DAL.Silos.Movement_DispatchPalletList
Imports GALROREN.Common.DAL.Silos.Movement_List
Imports GALROREN.Common.DAL.Silos.Movement_ReportList
Imports GALROREN.Common.DAL.Silos.Movement_StockCageAssetList
Imports GALROREN.Common.DAL.Silos.Movement_StocktakeList
Imports GALROREN.Common.DAL.Silos.PickListItem_DispatchOrderStockLocation
Imports GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport
Imports GALROREN.Common.DAL.Silos.RepatAssetDecision
Imports GALROREN.Common.DAL.Silos.SalesOrder
Imports GALROREN.Common.DAL.Silos.SalesOrder_Add
Imports GALROREN.Common.DAL.Silos.SalesOrder_List
Imports GALROREN.Common.DAL.Silos.SalesOrder_Report
Imports GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadList
Imports GALROREN.Common.DAL.Silos.SalesOrder_Search
Imports GALROREN.Common.DAL.Silos.SalesOrderLine
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AdditionalAsset_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AssetMatchTypeID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ByAssetID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchLoadID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ByDispatchOrderID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_CheckedInList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_CheckedInWebList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInChangeList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ConveyorList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_Destroyed_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DestructionApprovalList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DestructionApproved_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DestructionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DispatchApprovalList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DispatchApproved_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_Dispatched_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ExpectedAsset_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_FailedInWarranty_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_FailedNonWarranty_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_FailedOutWarranty_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_FailedUnknownWarranty_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetActionText
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetConfirmedList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetConfirmedSummaryList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionInProgressList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionReviewList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetDispatchDestructionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReq
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_List
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummarySubTotalList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummaryTotalList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckInPhotoList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingComplete_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingDestructionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ReceivedAsset_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDispatchDestructionList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_Repatriated_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSummaryList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractTransferList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_Stored_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_Summary_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_TriageAsset_ReportList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_Validate
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail
Imports GALROREN.Common.DAL.Silos.SalesOrderLineFile
Imports GALROREN.Common.DAL.Silos.SalesOrderTransferLine_List
Imports GALROREN.Common.DAL.Silos.ServiceContract
Imports GALROREN.Common.DAL.Silos.ServiceContract_BySalesOrderID
Imports GALROREN.Common.DAL.Silos.ServiceContract_List
Imports GALROREN.Common.DAL.Silos.ServiceContract_SimpleList
Imports GALROREN.Common.DAL.Silos.ServiceContractAssignment
Imports GALROREN.Common.DAL.Silos.ServiceContractAssignment_List
Imports GALROREN.Common.DAL.Silos.ServiceContractFile
Imports GALROREN.Common.DAL.Silos.ServiceContractItem_InvalidImport
Imports GALROREN.Common.DAL.Silos.ServiceContractItem_List
Imports GALROREN.Common.DAL.Silos.ServiceContractItem_ValidImport
Imports GALROREN.Common.DAL.Silos.ServiceContractModel
Imports GALROREN.Common.DAL.Silos.ServiceItem
Imports GALROREN.Common.DAL.Silos.ServiceItem_List
Imports GALROREN.Common.DAL.Silos.ServiceItemFailureCategory
Imports GALROREN.Common.DAL.Silos.ServiceItemFailureCategory_List
Imports GALROREN.Common.DAL.Silos.SIMIMEI_RecoveryList
Imports GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn
Imports GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchLayerList
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchLayerSimpleList
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPallet
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList
Imports GALROREN.Common.DAL.Silos.StockLocation_HandlingUnit
Imports GALROREN.Common.DAL.Silos.StockLocation_HandlingUnitList
Imports GALROREN.Common.DAL.Silos.StockLocation_ItemList
Imports GALROREN.Common.DAL.Silos.StockLocation_ItemReportList
Imports GALROREN.Common.DAL.Silos.StockLocation_StockCage
Imports GALROREN.Common.DAL.Silos.StockLocation_StockCageByHandlingUnitList
Imports GALROREN.Common.DAL.Silos.StockLocation_StockCageList
Imports GALROREN.Common.DAL.Silos.StockLocation_StockCageMixedAssetList
Imports GALROREN.Common.DAL.Silos.StockLocation_StockCageSimpleList
Imports GALROREN.Common.DAL.Silos.StockLocation_StockLayerList
Imports GALROREN.Common.DAL.Silos.StockLocation_StockLayerSimpleList
Imports GALROREN.Common.DAL.Silos.StockLocation_SuggestedDispatchPallet
Imports GALROREN.Common.DAL.Silos.StockLocation_SuggestedStockCageByAssetID
Imports GALROREN.Common.DAL.Silos.StockLocation_SuggestedStockCageCheckIn
Imports GALROREN.Common.DAL.Silos.StockLocation_Summary
Imports GALROREN.Common.DAL.Silos.StockLocation_Validate
Imports GALROREN.Common.DAL.Silos.StocktakeAsset
Imports GALROREN.Common.DAL.Silos.StocktakeAsset_FullList
Imports GALROREN.Common.DAL.Silos.StocktakeAssetAudit
Imports GALROREN.Common.DAL.Silos.StocktakeStockLocation
Imports GALROREN.Common.DAL.Silos.StocktakeStockLocation_DispatchPalletList
Imports GALROREN.Common.DAL.Silos.StocktakeStockLocation_StockCageList
Imports GALROREN.Common.DAL.Silos.StocktakeStockLocation_StocktakeAssetCount
Imports GALROREN.Common.DAL.Silos.UndoRepatAssetAction_ValidImport
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.ServiceContract
''' <summary>
''' Holds the two lists of caches to drop when a service contract changes. Each Clear empties a
''' whole cache, not only the entries tied to one contract, so neither method needs a contract ID.
''' Entries follow the alphabetical order of the Imports, which lets the save and delete lists be
''' compared line by line.
''' </summary>
Public Class CacheExpiry


#Region " ------------------------------------- Delete And Save -------------------------------------"
    ''' <summary>
    ''' Clears the 148 caches a save can make stale. Every cache cleared here is also cleared by
    ''' ExpireDeleteRelatedCache. When adding a cache to this list, add it to the delete list too,
    ''' or a delete will leave behind an entry that a save would drop. No lock is taken and nothing
    ''' is caught. If one Clear throws, the caches after it keep their entries and the exception
    ''' reaches the caller.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' All sixteen Asset caches are cleared on save as well as on delete.
        DataLayer.Asset.CacheItemList.Clear()
        ' The sixteen Asset calls here and the first sixteen calls of ExpireDeleteRelatedCache
        ' name the same caches in the same order, so the two methods can be read side by side
        ' until the delete method reaches its AssetCheckIn pair. Keep that alignment when
        ' inserting an Asset cache by adding it at the same position in both methods.
        DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Asset_Editor.CacheItemList.Clear()
        DataLayer.Asset_Export.CacheItemList.Clear()
        DataLayer.Asset_List.CacheItemList.Clear()
        DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        DataLayer.Asset_OverviewList.CacheItemList.Clear()
        ' No value passes from one Clear to the next, so within the shown code the order of these
        ' calls matters only for how far the method gets if one of them throws. Asset_Query is the
        ' ninth call: a throw there leaves eight caches cleared and the 139 after it untouched.
        DataLayer.Asset_Query.CacheItemList.Clear()
        DataLayer.Asset_Search.CacheItemList.Clear()
        DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
        DataLayer.Asset_StockCageList.CacheItemList.Clear()
        DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        DataLayer.Asset_Web.CacheItemList.Clear()
        ' Asset_WebList ends the shared Asset block as the 16th call. From here the two methods
        ' drift apart: the delete method clears its two AssetCheckIn caches next, while this
        ' method moves straight to AssetEvent.
        DataLayer.Asset_WebList.CacheItemList.Clear()
        ' On save, only the ByServiceContract AssetModel list is cleared.
        ' AssetModel_ForeignAssetDecisionInProgress and AssetModel_RepatAssetDecisionInProgress
        ' are cleared only by a delete.
        DataLayer.AssetEvent.CacheItemList.Clear()
        DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
        ' AssetServiceItem and AssetServiceItem_List are cleared on both paths, while
        ' AssetServiceFile, which sorts just before them, appears only in the delete method. A new
        ' AssetService cache belongs in both methods if a save can make it stale, otherwise in the
        ' delete method alone.
        DataLayer.AssetServiceItem.CacheItemList.Clear()
        DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        ' AssetStatus_CurrentList and the four AssetStorage caches after it close the
        ' Asset-prefixed names on save. The two AssetType decision-in-progress lists that come
        ' next in the Imports are skipped here and are cleared by the delete method only.
        DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        DataLayer.AssetStorage_List.CacheItemList.Clear()
        DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        ' The four Client and four ClientInvoiceLine caches are cleared on both paths.
        ' ClientSIMIMEI is cleared only on delete.
        DataLayer.Client.CacheItemList.Clear()
        ' Client is the 26th call of this method: 16 Asset caches, nine from AssetEvent through
        ' AssetStorage_SummaryList, then Client. A throw from Client_List would leave those 26
        ' caches cleared and the remaining 121 as they were.
        DataLayer.Client_List.CacheItemList.Clear()
        DataLayer.Client_OwnerList.CacheItemList.Clear()
        DataLayer.Client_SimpleList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' The three ConveyorOutput caches are cleared on both paths. In the delete method they
        ' follow ClientSIMIMEI and ConsignmentClient_RepatAssetDecisionInProgress, neither of
        ' which this method clears.
        DataLayer.ConveyorOutput.CacheItemList.Clear()
        DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        ' Of the DestructionCertificate caches, only the asset list is cleared on save. Of the
        ' DispatchOrder caches, only StockCageValidate is cleared on save. The rest wait for a
        ' delete.
        DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        ' The delete method clears ten dispatch-related caches: three DispatchLoad, three
        ' DispatchOrder and four DispatchOrderStockLocation. This call is the only one of the ten
        ' made on save, so after a save the other nine keep their entries.
        DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        ' ModelGroup caches are cleared on save. Manufacturer_ByModelGroupOrAssetModel is cleared
        ' only on delete.
        DataLayer.ModelGroup.CacheItemList.Clear()
        ' ModelGroup, ModelGroup_SimpleList and ModelGroupItem are cleared as a unit on both
        ' paths. FailureCategory_ByServiceItem, FileRef_OrphanList and
        ' Manufacturer_ByModelGroupOrAssetModel sort between the dispatch caches and ModelGroup
        ' and are left for a delete, so save passes from DispatchOrder_StockCageValidate straight
        ' to ModelGroup.
        DataLayer.ModelGroup_SimpleList.CacheItemList.Clear()
        DataLayer.ModelGroupItem.CacheItemList.Clear()
        ' Save clears eight Movement lists. The two web lists, CheckInMovedFromConveyorWebList and
        ' DispatchOrderProcessedWebList, are cleared only on delete.
        DataLayer.Movement_AssetList.CacheItemList.Clear()
        ' The non-web CheckInMovedFromConveyorList is cleared here, but this method leaves the
        ' matching web list as it was; only a delete clears both.
        DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        ' Same split as the call above: the non-web DispatchOrderProcessedList is cleared on save,
        ' and its web counterpart waits for ExpireDeleteRelatedCache.
        DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Movement_List.CacheItemList.Clear()
        DataLayer.Movement_ReportList.CacheItemList.Clear()
        DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        ' Movement_StocktakeList closes the Movement block as the 49th call.
        ' PickListItem_DispatchOrderStockLocation, which sorts next in the Imports, is
        ' delete-only, as is RepatAssetAction_ValidImport, so save goes from here directly to
        ' RepatAssetDecision.
        DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' RepatAssetDecision is cleared on both paths. RepatAssetAction_ValidImport and
        ' UndoRepatAssetAction_ValidImport are cleared only on delete.
        DataLayer.RepatAssetDecision.CacheItemList.Clear()
        ' All six SalesOrder caches are cleared on both paths.
        DataLayer.SalesOrder.CacheItemList.Clear()
        ' A worked case of a failing call: RepatAssetDecision is the 50th call and SalesOrder the
        ' 51st. If SalesOrder_Add throws, those 51 caches are already cleared, the 96 after
        ' SalesOrder_Add keep their entries, and the exception leaves this method unhandled.
        DataLayer.SalesOrder_Add.CacheItemList.Clear()
        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        ' SalesOrder_Search is the 56th call. The 92 calls after it cover the SalesOrderLine,
        ' SalesOrderTransferLine, ServiceContract, StockLocation and Stocktake caches.
        DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Most SalesOrderLine caches are cleared here. A delete also clears Destroyed_ReportList,
        ' ForeignAssetActionText, InvalidServiceContractList,
        ' IsCheckedInServiceContractReqSummary, LastCheckedIn, QuarantineList,
        ' RepatAssetActionText, Repatriated_ReportList and SalesOrderLineFile.
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        ' The SalesOrderLine family runs to 67 calls here, from SalesOrderLine through
        ' SalesOrderLine_WebAuditTrail. The same stretch of the delete method has 76, and the
        ' extra nine are the delete-only names listed above.
        DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        ' CheckedInList and CheckedInWebList are both cleared here, unlike the Movement pair, so a
        ' web variant is not by itself a sign that a cache belongs only to the delete method.
        ' SalesOrderLine_WebAuditTrail further down is another web-named cache cleared on save.
        DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        ' DestructionApprovalList follows ConveyorList directly in this method. In the delete
        ' method Destroyed_ReportList sits between them, which is the first place where the two
        ' SalesOrderLine sequences stop lining up.
        DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
        ' Save clears fourteen SalesOrderLine report lists: AdditionalAsset, DestructionApproved,
        ' DispatchApproved, Dispatched, ExpectedAsset, the four Failed warranty lists,
        ' ProcessingComplete, ReceivedAsset, Stored, Summary and TriageAsset. The delete method
        ' clears sixteen, adding Destroyed and Repatriated.
        DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
        ' All seven ForeignAsset entries on this path end in List or SummaryList. The delete
        ' method also clears ForeignAssetActionText, placing it between
        ' FailedUnknownWarranty_ReportList and ForeignAssetConfirmedList.
        DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        ' After ForeignAssetPendingSummaryList the delete method clears InvalidServiceContractList
        ' before it reaches IsCheckedInServiceContractReq; this method goes on without it.
        DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        ' Only the IsCheckedInServiceContractReq list is cleared on save. Its Summary counterpart
        ' is cleared only by a delete.
        DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        ' SalesOrderLine_List follows IsCheckedInServiceContractReq directly here, while the
        ' delete method puts the Summary counterpart and LastCheckedIn between them.
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        ' Six SalesOrderLine names contain ServiceContract. Four of them,
        ' IsCheckedInServiceContractReq, OriginalServiceContractList, ServiceContractID and
        ' ServiceContractTransferList, are cleared on save. InvalidServiceContractList and
        ' IsCheckedInServiceContractReqSummary are cleared only on delete.
        DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
        ' ProcessingSummaryList is followed here by ReceivedAsset_ReportList. The delete method
        ' clears QuarantineList between the two.
        DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        ' RepatAssetActionList is cleared here while RepatAssetActionText is not. In the delete
        ' method the text cache comes directly after this list, matching the ForeignAsset pair,
        ' where the text cache is also delete-only.
        DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        ' RepatList is followed here by RepatriationTransferList. The delete method clears
        ' Repatriated_ReportList between them.
        DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        ' WebAuditTrail is the last underscore name of the SalesOrderLine family on both paths.
        ' The delete method then clears SalesOrderLineFile, which the Imports list after all the
        ' underscore names, before it reaches SalesOrderTransferLine_List.
        DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' SalesOrderTransferLine_List is the 124th call and is cleared on both paths.
        DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' Save clears the ServiceContract record and list caches, along with the assignment, item
        ' list, valid import and model caches. ServiceContractFile and
        ' ServiceContractItem_InvalidImport are cleared only on delete, and so are the four
        ' ServiceItem caches.
        DataLayer.ServiceContract.CacheItemList.Clear()
        ' Save clears nine ServiceContract-prefixed caches, and all nine appear in the delete
        ' method too. That method clears eleven, adding ServiceContractFile and
        ' ServiceContractItem_InvalidImport.
        DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        DataLayer.ServiceContract_List.CacheItemList.Clear()
        DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        DataLayer.ServiceContractAssignment.CacheItemList.Clear()
        DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
        DataLayer.ServiceContractItem_List.CacheItemList.Clear()
        DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
        ' ServiceContractModel is the 133rd call. The five caches that follow it in the Imports,
        ' the four ServiceItem and ServiceItemFailureCategory caches and SIMIMEI_RecoveryList, are
        ' delete-only, so save moves straight on to StockLocation.
        DataLayer.ServiceContractModel.CacheItemList.Clear()
        ' Save clears the StockLocation item, stock cage, suggestion, summary and validate caches.
        ' The delivery pallet, dispatch layer, dispatch pallet, handling unit and stock layer
        ' caches are cleared only on delete, as is StockCageMixedAssetList.
        DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        ' Save clears eleven StockLocation caches and the delete method clears 23. The twelve in
        ' between are the nine delivery pallet, dispatch layer, dispatch pallet and handling unit
        ' caches, plus StockCageMixedAssetList and the two StockLayer lists.
        DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        ' StockCageByHandlingUnitList is cleared on save even though both HandlingUnit caches are
        ' delete-only, so sharing the HandlingUnit word does not decide which method a cache
        ' belongs in.
        DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        ' StockCageSimpleList follows StockCageList directly here. The delete method clears
        ' StockCageMixedAssetList between them, then both StockLayer lists, before it reaches the
        ' Suggested caches.
        DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        ' SuggestedDispatchPallet is cleared on save, while StockLocation_DispatchPallet and the
        ' other dispatch pallet lists are cleared only on delete.
        DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        ' All three StockLocation_Suggested caches are cleared on both paths, and so are Summary
        ' and Validate after them.
        DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        DataLayer.StockLocation_Summary.CacheItemList.Clear()
        ' StockLocation_Validate is the 144th call. The four Stocktake calls below bring the total
        ' to 148.
        DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' Save clears the three StocktakeAsset caches and
        ' StocktakeStockLocation_StocktakeAssetCount. The other three StocktakeStockLocation
        ' caches are cleared only on delete.
        DataLayer.StocktakeAsset.CacheItemList.Clear()
        DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        ' This is the last of the 148 calls. UndoRepatAssetAction_ValidImport, which
        ' ExpireDeleteRelatedCache clears last, has no call in this method.
        DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

    End Sub


    ''' <summary>
    ''' Clears 211 caches: the 148 cleared on save plus 63 that only a delete touches. Calling
    ''' ExpireSaveRelatedCache after this one would clear nothing new. As with save, no lock is
    ''' taken and nothing is caught. A throw from one Clear leaves every later cache in this list
    ''' uncleared.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        ' This method does not call ExpireSaveRelatedCache and repeats each of its entries itself,
        ' so running it alone clears every cache a save would. The sixteen Asset calls at its
        ' start match the save method one for one and in the same order.
        DataLayer.Asset.CacheItemList.Clear()
        DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Asset_Editor.CacheItemList.Clear()
        DataLayer.Asset_Export.CacheItemList.Clear()
        DataLayer.Asset_List.CacheItemList.Clear()
        DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        ' A worked case of a failing call: Asset_OverviewList is the eighth call. If it throws,
        ' the seven Asset caches before it are cleared and the other 203 entries in this method
        ' are left as they were, including all 63 delete-only caches.
        DataLayer.Asset_OverviewList.CacheItemList.Clear()
        DataLayer.Asset_Query.CacheItemList.Clear()
        DataLayer.Asset_Search.CacheItemList.Clear()
        DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
        DataLayer.Asset_StockCageList.CacheItemList.Clear()
        DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        DataLayer.Asset_Web.CacheItemList.Clear()
        DataLayer.Asset_WebList.CacheItemList.Clear()
        ' Delete-only: the two AssetCheckIn caches.
        DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        ' With AssetCheckIn_ByUniqueIdentifier above it, this is the 18th call. These two are the
        ' first entries with no counterpart in the save method, so the two methods stop lining up
        ' here.
        DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        ' AssetEvent and AssetModel_ByServiceContract are shared with save, where they are the
        ' 17th and 18th calls. Here they are the 19th and 20th.
        DataLayer.AssetEvent.CacheItemList.Clear()
        DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
        ' Delete-only: the AssetModel and AssetType decision-in-progress lists and the four
        ' AssetPreCheckInItem lists.
        DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        ' Delete-only: AssetServiceFile. Its AssetServiceItem neighbours are cleared on save as
        ' well.
        DataLayer.AssetServiceFile.CacheItemList.Clear()
        DataLayer.AssetServiceItem.CacheItemList.Clear()
        DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        ' AssetStatus_CurrentList and the four AssetStorage caches are shared with save, which
        ' clears them as its 21st to 25th calls.
        DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        DataLayer.AssetStorage_List.CacheItemList.Clear()
        DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        ' Delete-only: the AssetType decision-in-progress pair. They sort after AssetStorage,
        ' apart from the AssetModel pair cleared earlier in this method, so check both places when
        ' changing either pair.
        DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' Client is the 37th call here and the 26th on save. The eleven delete-only caches cleared
        ' so far account for the difference: two AssetCheckIn, two AssetModel decision, four
        ' AssetPreCheckInItem, AssetServiceFile and two AssetType decision lists.
        DataLayer.Client.CacheItemList.Clear()
        DataLayer.Client_List.CacheItemList.Clear()
        DataLayer.Client_OwnerList.CacheItemList.Clear()
        DataLayer.Client_SimpleList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        ' Delete-only: ClientSIMIMEI and ConsignmentClient_RepatAssetDecisionInProgress.
        DataLayer.ClientSIMIMEI.CacheItemList.Clear()
        DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' ConveyorOutput and its two lists resume the shared sequence as the 47th to 49th calls
        ' here, against the 34th to 36th on save.
        DataLayer.ConveyorOutput.CacheItemList.Clear()
        DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        ' Delete-only: the DestructionCertificate list and web list.
        DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
        ' Delete-only: the three DispatchLoad caches, DispatchOrder_ByDispatchLoadID,
        ' DispatchOrder_DispatchList and the four DispatchOrderStockLocation lists.
        ' DispatchOrder_StockCageValidate on the line after them is cleared on save as well.
        DataLayer.DispatchLoad.CacheItemList.Clear()
        ' The DispatchLoad calls begin a run of ten dispatch caches. Only
        ' DispatchOrder_StockCageValidate among them is also cleared on save, so nine of the ten
        ' are cleared only when this method runs.
        DataLayer.DispatchLoad_List.CacheItemList.Clear()
        DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        ' Delete-only: FailureCategory_ByServiceItem, FileRef_OrphanList and
        ' Manufacturer_ByModelGroupOrAssetModel.
        DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
        DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
        ' ModelGroup, ModelGroup_SimpleList and ModelGroupItem are shared with save, where they
        ' are the 39th to 41st calls.
        DataLayer.ModelGroup.CacheItemList.Clear()
        DataLayer.ModelGroup_SimpleList.CacheItemList.Clear()
        DataLayer.ModelGroupItem.CacheItemList.Clear()
        DataLayer.Movement_AssetList.CacheItemList.Clear()
        ' Movement_AssetList and CheckInMovedFromConveyorList are shared with save. This method
        ' clears ten Movement lists in all, eight non-web and two web.
        DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        ' Delete-only: the Movement web list, as is the second one two lines below.
        DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        ' The last five Movement lists are shared with save, where they are the 45th to 49th
        ' calls.
        DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        DataLayer.Movement_List.CacheItemList.Clear()
        DataLayer.Movement_ReportList.CacheItemList.Clear()
        DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' Delete-only: PickListItem_DispatchOrderStockLocation and RepatAssetAction_ValidImport.
        DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        ' RepatAssetAction_ValidImport is cleared here, and UndoRepatAssetAction_ValidImport,
        ' which the Imports list last, is the final call of this method. Neither appears in the
        ' save method.
        DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
        ' RepatAssetDecision is shared with save, and so are the six SalesOrder caches that follow
        ' it.
        DataLayer.RepatAssetDecision.CacheItemList.Clear()
        DataLayer.SalesOrder.CacheItemList.Clear()
        DataLayer.SalesOrder_Add.CacheItemList.Clear()
        DataLayer.SalesOrder_List.CacheItemList.Clear()
        DataLayer.SalesOrder_Report.CacheItemList.Clear()
        DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        ' SalesOrder_Search is the 87th call here and the 56th on save. The 31 delete-only caches
        ' cleared before it account for the gap.
        DataLayer.SalesOrder_Search.CacheItemList.Clear()
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        ' The SalesOrderLine family runs to 76 calls here, from SalesOrderLine through
        ' SalesOrderLineFile, against 67 in the save method.
        DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        ' Delete-only among the SalesOrderLine caches. The others that only a delete clears are
        ' ForeignAssetActionText, InvalidServiceContractList,
        ' IsCheckedInServiceContractReqSummary, LastCheckedIn, QuarantineList,
        ' RepatAssetActionText, Repatriated_ReportList and SalesOrderLineFile.
        DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
        ' ForeignAssetActionText and RepatAssetActionText are the two action text caches. Both are
        ' delete-only, while every ForeignAsset and RepatAsset list beside them is cleared on save
        ' too.
        DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        ' InvalidServiceContractList is delete-only, and so are
        ' IsCheckedInServiceContractReqSummary and LastCheckedIn two and three calls below.
        ' IsCheckedInServiceContractReq, between them, is shared with save.
        DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
        DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        ' SalesOrderLineFile is the 163rd call and the last of the SalesOrderLine family. It is
        ' the only name in that family without an underscore.
        DataLayer.SalesOrderLineFile.CacheItemList.Clear()
        DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' A worked case of a failing call: ServiceContract is the 165th call. If it throws, 164
        ' caches are already cleared and the 46 after it keep their entries, among them
        ' ServiceContractFile, the ServiceItem caches and all StockLocation and Stocktake caches.
        DataLayer.ServiceContract.CacheItemList.Clear()
        DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        DataLayer.ServiceContract_List.CacheItemList.Clear()
        DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        DataLayer.ServiceContractAssignment.CacheItemList.Clear()
        DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
        ' Delete-only: ServiceContractFile. ServiceContractItem_InvalidImport on the next line is
        ' delete-only too, while the valid import list is cleared on both paths.
        DataLayer.ServiceContractFile.CacheItemList.Clear()
        DataLayer.ServiceContractItem_InvalidImport.CacheItemList.Clear()
        DataLayer.ServiceContractItem_List.CacheItemList.Clear()
        DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
        DataLayer.ServiceContractModel.CacheItemList.Clear()
        ' Delete-only: the four ServiceItem and ServiceItemFailureCategory caches and
        ' SIMIMEI_RecoveryList.
        DataLayer.ServiceItem.CacheItemList.Clear()
        DataLayer.ServiceItem_List.CacheItemList.Clear()
        DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
        DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
        ' SIMIMEI_RecoveryList and ClientSIMIMEI are both delete-only, so the save method clears
        ' no SIMIMEI cache.
        DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
        ' Delete-only: the StockLocation delivery pallet, dispatch layer, dispatch pallet and
        ' handling unit caches that run to StockLocation_HandlingUnitList. StockCageMixedAssetList
        ' and the two StockLayer lists below are delete-only too.
        DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        ' This method clears 23 StockLocation caches, against eleven on save. The twelve
        ' delete-only ones are the nine from here through HandlingUnitList,
        ' StockCageMixedAssetList and the two StockLayer lists.
        DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        ' ItemList and ItemReportList resume the shared StockLocation sequence, followed by
        ' StockCage, StockCageByHandlingUnitList and StockCageList.
        DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        ' The three Suggested caches, Summary and Validate close the StockLocation block, and all
        ' five are shared with save.
        DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        DataLayer.StockLocation_Summary.CacheItemList.Clear()
        DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' The three StocktakeAsset caches are shared with save, where they are the 145th to 147th
        ' calls.
        DataLayer.StocktakeAsset.CacheItemList.Clear()
        DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        ' Delete-only: StocktakeStockLocation and its DispatchPalletList and StockCageList caches.
        ' StocktakeAssetCount after them is cleared on save as well.
        DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        ' StocktakeAssetCount is the 210th call and the last one shared with save, where it is the
        ' 148th. Only UndoRepatAssetAction_ValidImport follows it.
        DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        ' Delete-only: UndoRepatAssetAction_ValidImport.
        DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
    End Sub
#End Region

End Class
End Namespace
