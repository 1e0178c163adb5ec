' Empties, in place, the CacheItemList of 208 types under APSV.DataLayer through one shared,
' parameterless method, so every entry those lists hold is dropped at once rather than by key or
' by record. The class keeps no state of its own: everything it changes lives on the data-layer
' types, reached through their type names without any instance. The calls run one after another
' with no error handling, so a caller either gets all 208 lists emptied or an exception partway
' through that leaves the rest untouched.
Imports GALROREN.Common.DAL.Silos.Common.Methods
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Methods
Imports GALROREN.Common.Domain.Helpers
Imports GALROREN.Common.Log

Namespace Silos.UndoRepatAssetAction_Commit
    ''' <summary>
    ''' Holds only the one shared method, so nothing needs to create an instance to use it and there
    ''' are no fields of its own that could go stale between calls.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Takes no arguments and returns nothing, so it cannot narrow what it clears: every call
        ''' empties all the lists below in full, whatever records the caller has changed. Calling it
        ''' twice in a row does no harm, because Clear on an already empty list leaves it empty. If
        ''' any CacheItemList here is Nothing, that member access throws a NullReferenceException
        ''' and every later line is skipped. For example, a failure on the fifth call, Asset_Editor,
        ''' leaves 208 − 5 = 203 lists with their entries.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Clear empties the existing list object rather than assigning a new one, so any other
            ' code that holds a reference to this same list sees it empty as well.
            APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
            ' Asset and each underscore variant below get a call of their own. Dropping a
            ' variant's line removes the only statement in this method that names that variant's
            ' list, while the lists around it are still emptied.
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
            ' Clear takes no key, so a list whose type name suggests lookup by identifier loses
            ' everything, exactly like the full-list variants beside it.
            APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
            APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            ' The ForeignAsset and RepatAsset decision-in-progress lists for models, here and for
            ' types further down, are cleared in the same pass. After a normal return, neither
            ' kind keeps entries from before the call.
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
            ' No line checks whether a list holds anything before clearing it. Each call is
            ' unconditional, so the cost grows with the number of types listed, not with how much
            ' is cached.
            APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
            ' Configuration lists are emptied together with the record lists. After this method
            ' returns normally, they too start empty, just like every other list in the sequence.
            APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
            APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
            APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
            APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
            ' Nothing in this method passes a result from one call to the next, so the
            ' alphabetical order is only for reading. A new type can be inserted at its
            ' alphabetical place without changing what the method does.
            APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
            ' DispatchLoad and DispatchOrder each appear both as a base name and as several
            ' variants. Every one is named separately, so keeping the set complete means adding a
            ' line for any new variant.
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
            APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
            ' The lists are emptied one line at a time, not in a single step. Until the method
            ' reaches a given line, that list still holds whatever it held before the call.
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
            APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
            ' RepatAssetAction and its list and import variants sit in the middle of the sequence.
            ' If an earlier call throws, these three are among the lists left as they were.
            APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            ' SalesOrder variants come right before the SalesOrderLine run. An exception anywhere
            ' in the Asset, Dispatch or Movement lines above stops the method before any of them
            ' is reached.
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            ' The SalesOrderLine family is the longest run of variants in the method. Each report,
            ' list and editor variant has its own line, and none is cleared through another's call
            ' here.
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
            ' Foreign-asset lists for sales-order lines are emptied here, apart from the model and
            ' type decision lists cleared earlier. Both groups are done by the time the method
            ' returns normally.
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
            ' Repat-related sales-order line lists follow. Like every other line, each one clears
            ' its whole list whatever the entries refer to.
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
            APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' ServiceContract and its variants are cleared after every SalesOrderLine list. An
            ' exception in that long run leaves these four with their entries.
            APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
            ' StockLocation variants come next. Like the rest, they are reached through the type
            ' name, so the lists being emptied are the shared ones, not a per-instance copy.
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
            ' StockLocationMovement lists are separate from the StockLocation and Movement lists
            ' cleared earlier, so each needs its own line here.
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            ' The Stocktake lists come near the end. They are emptied only if every call before
            ' them returns without throwing.
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            ' This is the last call in the sequence, so its list is emptied only if all 207
            ' earlier calls returned normally. When it returns, every list named in the method has
            ' been cleared.
            APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
