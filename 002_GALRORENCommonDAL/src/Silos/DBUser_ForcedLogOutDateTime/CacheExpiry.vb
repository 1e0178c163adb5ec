' Empties the cache lists held by a long, fixed set of APSV.DataLayer types in one call.
' CacheExpiry keeps no state of its own. ExpireProcessRelatedCache reaches each list through its
' type's full name and calls Clear on it, one after another, with no input, branching or return
' value. The calls come in runs: first a long run of process and business types sorted by name,
' then a run of user, permission and security types, then three single entries under the file's
' own headings. No exception is caught, so a Clear that throws stops the sequence and leaves every
' later list as it was.
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_ForcedLogOutDateTime
    ''' <summary>
    ''' Has no fields or instance members, so callers never need an instance. Each call works on the
    ''' lists the data layer types expose through their type names, not on anything owned by an
    ''' object of this class.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Its whole result is a side effect: when the routine returns normally, every
        ''' CacheItemList named below has had Clear called on it. No line here reads another line's
        ''' result, and each line touches a different list, so the calls do not depend on each
        ''' other's order. Lines can be added or moved freely, but a data layer type left out of
        ''' this routine keeps whatever its list held.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()


            ' The process and business caches start here and run to VATRate, sorted by type name
            ' with case ignored. Keeping that order lets a maintainer quickly check whether a
            ' given data layer type is already listed before adding it.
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
            APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
            APSV.DataLayer.Asset_Web.CacheItemList.Clear()
            APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
            APSV.DataLayer.AssetEvent.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
            APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStatus.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
            APSV.DataLayer.AssetType.CacheItemList.Clear()
            APSV.DataLayer.ClientAsset.CacheItemList.Clear()
            APSV.DataLayer.ClientAssetModel.CacheItemList.Clear()
            APSV.DataLayer.ClientAssetType_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceEmail.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
            APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
            APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceReview.CacheItemList.Clear()
            APSV.DataLayer.ClientPriceReview_List.CacheItemList.Clear()
            APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
            APSV.DataLayer.ConveyorLaneOwnerClient.CacheItemList.Clear()
            ' This user list is cleared with the process caches rather than in the user and
            ' security run further down. Both runs happen in the same call, so its position does
            ' not change the outcome.
            APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
            APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
            APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
            APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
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
            APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
            APSV.DataLayer.FileRef.CacheItemList.Clear()
            APSV.DataLayer.Haulier.CacheItemList.Clear()
            APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
            APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
            APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.Movement_List.CacheItemList.Clear()
            APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
            APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.NominalCode.CacheItemList.Clear()
            ' The pick list, repatriation, report file and sales order entries that follow are
            ' cleared the same way as the rest. Nothing between here and VATRate is conditional,
            ' so every one of them is cleared on each call unless an earlier Clear throws.
            APSV.DataLayer.PickList.CacheItemList.Clear()
            APSV.DataLayer.PickList_List.CacheItemList.Clear()
            APSV.DataLayer.PickListItem.CacheItemList.Clear()
            APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
            APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
            APSV.DataLayer.ReportFile.CacheItemList.Clear()
            APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
            APSV.DataLayer.ReturnReason.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
            ' The service contract, stock location, stocktake, template file and VAT rate lists
            ' finish the sorted run. Any new type in these areas has to be added by hand, because
            ' nothing here discovers data layer types automatically.
            APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
            APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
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
            APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
            APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
            APSV.DataLayer.TemplateFile.CacheItemList.Clear()
            APSV.DataLayer.VATRate.CacheItemList.Clear()

            ' The user, permission and row security lists are cleared next, in the same pass as
            ' the process data. After a normal return, none of the user or permission data these
            ' lists held before the call is left in them.
            APSV.DataLayer.DBUser.CacheItemList.Clear()
            APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_List.CacheItemList.Clear()
            APSV.DataLayer.DBUser_Options.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
            APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            APSV.DataLayer.Permissions.CacheItemList.Clear()
            APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
            APSV.DataLayer.RowSecurity.CacheItemList.Clear()
            APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            ' This is the last entry in the security run. Below it, the three single entries under
            ' their own headings end the sequence. Because nothing is caught, an exception from
            ' any earlier Clear means these final lists are never reached and keep their contents.
            APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()

            '' Automation
            APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

            '' Scheduled Job related
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()

            '' Website Menu Options
            APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
