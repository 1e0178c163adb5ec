' Empties the cached item lists of a fixed set of APSV.DataLayer types, so that each of those
' lists holds no entries once the method returns normally. The class exposes one shared method
' that takes no input and returns nothing, and its steps run in sequence with no branching. Each
' list is reached through a type path rather than an object instance, so every caller in the
' process shares the lists this method empties. Callers need no setup before calling it, and no
' step uses a value produced by an earlier step.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceContract_UpdateAssetType
''' <summary>
''' The shown member is called through the class name, so no object of this class has to be created
''' before clearing the caches.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Every listed cache is cleared on every call, whether or not it currently holds entries,
    ''' because no step is guarded by a condition or a check on what the list contains.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' No Try block surrounds these calls, so if one Clear throws, the method exits at that
        ' point and the later lists keep their entries. For example, a failure on the Client list
        ' would leave every Asset list above it empty and every list from Client onward unchanged.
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
        ' These names sort after the underscore-joined Asset names because the list follows its
        ' own alphabetical order. When adding a type, place it in that order so that a duplicate
        ' or a gap is easy to spot.
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        ' Client lists are cleared in the same pass as the asset lists, so one call leaves both
        ' groups empty together and neither group can keep older entries after a normal return.
        APSV.DataLayer.Client.CacheItemList.Clear()
        APSV.DataLayer.Client_List.CacheItemList.Clear()
        APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
        APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
        ' Each added line must name a type that exposes a CacheItemList with a parameterless
        ' Clear, or the project will not compile. A type missing from this sequence keeps its
        ' cached entries when the method runs.
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        ' Single-type entries such as this one get no special handling; each is one unconditional
        ' Clear call like every other line.
        APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
        ' The Movement lists are grouped by their shared prefix, so reordering steps within a
        ' group changes nothing, since no call depends on another's result.
        APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.Movement_List.CacheItemList.Clear()
        APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
        ' The SalesOrder group begins here, and the SalesOrderLine group follows it, which is the
        ' longest run in the method. A failure anywhere in that run leaves all groups above it
        ' already cleared.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        ' Each SalesOrderLine variant has its own CacheItemList, so clearing one variant does not
        ' empty another. Every variant whose cache must be emptied needs its own line here.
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
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        ' Report-list and plain-list variants of the same prefix are cleared alike, and no line
        ' passes a filter or key, so each Clear removes a whole list rather than selected entries.
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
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
        APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        ' This entry and the next are kept apart from the ServiceContract group below because the
        ' sequence sorts on the full type name, and the SalesOrderLine prefix comes first.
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
        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' The ServiceContract lists are reached only after all the SalesOrder lists, so if an
        ' earlier step throws, these lists keep their entries.
        APSV.DataLayer.ServiceContract.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractModel.CacheItemList.Clear()
        ' The StockLocation lists are cleared unconditionally like the rest; the method never
        ' checks whether a list holds entries before calling Clear.
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
        ' The Stocktake lists end the sequence, so they are emptied only if every earlier Clear
        ' returns without throwing.
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        ' This is the last step, and nothing runs after it. A normal return therefore means every
        ' list named above has had Clear called once during this call.
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

    End Sub

End Class
End Namespace
