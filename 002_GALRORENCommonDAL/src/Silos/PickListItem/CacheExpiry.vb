Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickListItem
''' <summary>
''' Holds the cache clearing that follows a pick-list item save. The class keeps no state of its
''' own, and all of its work is in the shared method below.
''' </summary>
Public Class CacheExpiry

#Region " Methods "
    ''' <summary>
    ''' Call this only after the save has been written to the database. If it runs earlier, a read
    ''' that falls between the clear and the write can fill a cache again with the old rows, and
    ''' nothing here clears it a second time. Clear takes no key, so each list named here is emptied
    ''' whole. One saved item therefore drops every cached result in these lists, and the next read
    ''' of each one goes back to the database. Any new cached list whose results can change when a
    ''' pick-list item is saved needs its own line here. Without one, it keeps returning the
    ''' pre-save result until something else clears it.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The clears run one after another with no error handling. If any call throws, the lines
        ' after it never run. The caches above that line are then empty while the ones below stay
        ' stale, and the caller gets the exception with only part of the set cleared. The entries
        ' are sorted by name, ignoring case, so a missing or repeated entry is easy to spot when
        ' the list is edited.
        APSV.DataLayer.Asset.CacheItemList.Clear
        ' In this sort an underscore comes before every letter, so all the Asset_ entries sit
        ' ahead of AssetCheckIn_ByUniqueIdentifier and the other AssetX names. A new Asset_ entry
        ' goes inside this block, after the plain Asset line above, and not among the entries that
        ' start with AssetC or later letters.
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
        APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.Asset_Editor.CacheItemList.Clear
        APSV.DataLayer.Asset_Export.CacheItemList.Clear
        APSV.DataLayer.Asset_List.CacheItemList.Clear
        APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
        APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
        APSV.DataLayer.Asset_Query.CacheItemList.Clear
        APSV.DataLayer.Asset_Search.CacheItemList.Clear
        APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear
        APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
        APSV.DataLayer.Asset_Web.CacheItemList.Clear
        APSV.DataLayer.Asset_WebList.CacheItemList.Clear
        ' The two AssetCheckIn entries are kept apart from the Asset_ block by the sort. Their
        ' names carry no underscore after Asset, so they fall after every Asset_ entry.
        APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear
        APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear
        APSV.DataLayer.AssetEvent.CacheItemList.Clear
        ' These model entries have matching entries under AssetType further down. A change that
        ' adds or drops one of the pair has to be looked for there as well, since the sort places
        ' the two many lines apart.
        APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear
        APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear
        APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear
        APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear
        APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear
        APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear
        APSV.DataLayer.AssetServiceFile.CacheItemList.Clear
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear
        APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
        ' AssetStorage_Summary_ReportList comes before AssetStorage_SummaryList because the two
        ' names are the same up to the character after Summary. The underscore there sorts ahead
        ' of the letter L. When editing either entry, check both, since they are easy to mistake
        ' for one another.
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear
        APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear
        APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear
        ' CalcStockLocation_StockAnalysis is filed under C by its full name. Someone who searches
        ' this method for StockLocation entries by looking only at the block that starts with
        ' StockLocation_ will not find it there.
        APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear
        ' The six ClientInvoiceLine entries run from here through ClientInvoiceLine_ReportList.
        ' The plain name comes first, and the underscore names follow in order.
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
        ' ClientSIMIMEI is sorted under C, while SIMIMEI_RecoveryList appears much later under S.
        ' Both need checking when a change touches either of them.
        APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear
        APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear
        APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear
        APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear
        ' The three ConveyorOutput entries follow the Config_Conveyor entries. The sort ignores
        ' case, so every one of them lands after ConsignmentClient.
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
        APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear
        APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear
        APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear
        ' The dispatch entries form one unbroken run of thirteen lines. DispatchLoad comes first,
        ' then DispatchOrder, then DispatchOrderStockLocation. Each group puts its plain name
        ' before its underscore names.
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear
        APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear
        ' The ten Movement_ entries are separate from the StockLocationMovement entries further
        ' down. Those six sort under S and have to be checked on their own.
        APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
        APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
        APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear
        APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
        APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear
        APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.Movement_List.CacheItemList.Clear
        APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
        APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
        APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
        ' These entries cover the pick-list and pick-list item lists themselves. The others are
        ' lists over related data that a pick-list item save may leave stale, such as assets,
        ' orders, dispatch, stock locations and stocktakes.
        APSV.DataLayer.PickList.CacheItemList.Clear
        ' PickList_List follows the plain PickList line just above it, and the three PickListItem
        ' entries come after. Only one other entry in the method has PickList in its name,
        ' StockLocationMovement_PickListList, and it sits in the StockLocationMovement block.
        APSV.DataLayer.PickList_List.CacheItemList.Clear
        APSV.DataLayer.PickListItem.CacheItemList.Clear
        APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear
        APSV.DataLayer.PickListItem_List.CacheItemList.Clear
        ' RepatAssetAction_ValidImport sorts under R. Its counterpart with the Undo prefix sorts
        ' under U at the end of the sorted run, so the two entries are far apart even though their
        ' names differ only by that prefix.
        APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear
        ' The six SalesOrder entries come before every SalesOrderLine entry because the two names
        ' differ at the character after SalesOrder. There, an underscore comes before the letter
        ' L.
        APSV.DataLayer.SalesOrder.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
        ' The SalesOrderLine block runs from here through SalesOrderLine_WebAuditTrail. At 75
        ' entries it is the largest block in the method, about a third of the 228 clears counted
        ' with Config and the two unnumbered lines.
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear
        ' The four Failed warranty report entries are in alphabetical order: In, Non, Out and
        ' Unknown. A further variant goes wherever its word sorts, not at the end of the four.
        APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear
        ' A worked case of a failure partway through. The unnumbered Asset line, the 75 entries
        ' after it, the unnumbered PickList line and the 49 entries from PickList_List up to here
        ' make 126 clears. If this call threw, those 126 would be done. The 100 sorted entries
        ' after it and the Config entry at the end, 101 in all, would still hold their old
        ' results.
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear
        ' The Repat names are compared one character at a time, not word by word. That is why
        ' RepatList, Repatriated_ReportList and RepatriationTransferList sit between
        ' RepatAssetDispatchDestructionList and RepatSummaryList.
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
        ' SalesOrderLine_ServiceContractID and SalesOrderLine_ServiceContractTransferList stay
        ' inside the SalesOrderLine block. The ServiceContract entries themselves appear a few
        ' lines below, after SalesOrderTransferLine_List.
        APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
        ' SalesOrderLineFile follows every SalesOrderLine_ entry because the character after
        ' SalesOrderLine is F here. An underscore sorts before that letter.
        APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear
        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
        ' The four ServiceContract entries come before SIMIMEI_RecoveryList. With case ignored,
        ' the comparison is "se" against "si", and "se" comes first.
        APSV.DataLayer.ServiceContract.CacheItemList.Clear
        APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear
        APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
        APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
        APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear
        ' The StockLocation_ block runs for 33 entries, from here through StockLocation_Validate.
        ' The six StockLocationMovement entries follow it because the underscore sorts before the
        ' letter M.
        APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear
        APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear
        APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear
        ' This block covers StockLocationMovement only, from HandlingUnitStockCageList through
        ' StocktakeList. Entries named Movement_ alone appear earlier, under M.
        APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
        APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
        ' Visual Basic ignores case in identifiers. A new entry spelled Stocktake where StockTake
        ' is already listed, or the other way round, names the same class and just repeats a
        ' clear. Mixed spellings here are ordered as if case did not matter, so StockTake and
        ' Stocktake_List sit next to each other.
        APSV.DataLayer.StockTake.CacheItemList.Clear
        APSV.DataLayer.Stocktake_List.CacheItemList.Clear
        APSV.DataLayer.StockTake_Simple.CacheItemList.Clear
        APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear
        ' StocktakeAsset, StocktakeAsset_FullList and StocktakeAssetAudit come in that order
        ' because the underscore in the middle entry sorts before the A of Audit.
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear
        APSV.DataLayer.StocktakeItem.CacheItemList.Clear
        APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear
        ' The eight StocktakeStockLocation entries close the Stocktake names. They come after
        ' StocktakeItem because S follows I.
        APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear
        APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear
        ' This is the last entry in the sorted run. Config follows it on its own line, outside the
        ' sort.
        APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear
        ' Config stands outside the sorted run above. Anyone checking whether a Config cache is
        ' cleared must look here as well as at its sorted place between ClientSIMIMEI and
        ' Config_ConveyorMode.
        APSV.DataLayer.Config.CacheItemList.Clear
    End Sub
#End Region

End Class
End Namespace
