' Empties the shared CacheItemList of a long, fixed set of data-layer types in one parameterless
' call, so that whatever those types kept in memory is dropped together. The file holds one class
' with one Shared method and no fields, and the method walks the types one after another. Each
' list is reached through its type name, so it is shared across the whole process: one call
' affects every user and thread, not only the caller. The set covers asset, invoice, dispatch,
' sales order, stock location and stocktake types, plus user, permission, session and security
' types.
Imports GALROREN.Common.DAL.Helpers.Extensions

Namespace Silos.Login
''' <summary>
''' Has no instance fields or instance members. It is used only through its Shared method, without
''' creating an object.
''' </summary>
Public Class CacheExpiry

#Region " Methods "

    ''' <summary>
    ''' Calls Clear on each listed type in turn, in the fixed order written below, with no
    ''' parameters, return value, lock or error handling. If one Clear throws, the exception goes
    ''' straight to the caller and every line after it is skipped, while the lists already cleared
    ''' stay cleared. A failed call therefore leaves some types cleared and some not. The method
    ''' takes no lock of its own, so what other threads do with a list during or after its Clear is
    ''' left to that list's own type.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Each type is written with its full namespace path, so every line resolves to the
        ' data-layer type whatever the file imports, and a type renamed or removed there shows up
        ' here as a build error. Asset types start the list. Each variant such as _List, _Search
        ' or _Web is a separate type name with its own CacheItemList, so each needs its own line
        ' here.
        GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.AssetType.CacheItemList.Clear()
        ' Client asset, invoice and price types follow. Invoice variants cover the main record and
        ' its emails, files, groups, lines and queries. This method names every variant directly
        ' rather than relying on one type to clear another, so a variant added elsewhere is only
        ' reached once a line for it is added here.
        GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetModel.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetType_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceEmail.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview_List.CacheItemList.Clear()
        ' Contact, conveyor and user-list types sit between the client and debit/credit groups
        ' because the first run of lines is ordered roughly alphabetically by type name.
        ' DBUser_SimpleList lands here by that ordering, apart from the other DBUser types near
        ' the end of the method.
        GALROREN.Common.Helpers.APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLaneOwnerClient.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
        ' Destruction certificate types, including the web list variant, are cleared before the
        ' dispatch group. As with every group, the order between groups only decides which lists
        ' are already empty if a later line throws, because no line in this method reads another
        ' type's list.
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
        ' Dispatch load and dispatch order types follow, including the lookup by dispatch load ID,
        ' the stock cage validation type, and the order's asset-type, file and layer-list
        ' variants. Each is a distinct name, so clearing DispatchOrder here does not stand in for
        ' any of its variants in this method.
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        ' FileRef and Haulier are single types with no variants listed. Like every line here, each
        ' clears only the list reached through that type name.
        GALROREN.Common.Helpers.APSV.DataLayer.FileRef.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Haulier.CacheItemList.Clear()
        ' Movement lists cleared here are separate names from the StockLocationMovement lists
        ' further down. A new movement-related type must be added under whichever prefix it uses,
        ' since a type missing from this method keeps its cached items through the call.
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        ' NominalCode stands alone between the movement and pick list groups, placed by the
        ' alphabetical ordering of the first run.
        GALROREN.Common.Helpers.APSV.DataLayer.NominalCode.CacheItemList.Clear()
        ' Pick list types and their item and list variants are cleared together, each through its
        ' own type name.
        GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
        ' Repatriation asset action types, with their list and file variants, come before the
        ' report file types. ReportFile_Pending is its own type, so pending report entries are
        ' cleared by its own line rather than through ReportFile.
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ReportFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
        ' ReturnReason is a single lookup type cleared in its alphabetical place ahead of the
        ' sales order groups.
        GALROREN.Common.Helpers.APSV.DataLayer.ReturnReason.CacheItemList.Clear()
        ' Sales order types start here, including the add, report, load list and search variants
        ' and the order's asset-type and file types. The order-line variants that follow are
        ' separate names and are cleared one by one, not through SalesOrder.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()
        ' SalesOrderLine has the longest run of variants in the method. It covers check-in,
        ' conveyor, destruction, foreign asset, repatriation, service contract, operative
        ' processing and summary, stock layer editing, report and audit-trail views. Each is a
        ' separate type, so a new order-line view needs its own line here to be reached by this
        ' method.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
        ' Sales order load types and the transfer line list close the sales order area.
        ' SalesOrderTransferLine_List follows the load types because of its name, not because it
        ' depends on them.
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        ' Service contract types, with their list, simple list, file and item list variants, are
        ' cleared before the stock location group.
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
        ' StockLocation variants cover delivery pallet check-in, dispatch layers and pallets,
        ' pallet labels, handling units, item lists, stock cages, stock layers, suggested
        ' locations and the summary. Each is reached through its own name, so every one is listed.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        ' StockLocationMovement lists are separate from the plain Movement lists cleared earlier,
        ' so both groups must be kept in mind when a movement view is added or renamed.
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        ' Stocktake asset, audit, item and stock location types follow, including the asset and
        ' item count types. Each of them is reached only through its own line.
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        ' TemplateFile and VATRate close the alphabetical run. The lines after them start a second
        ' run of user and security types, so a new non-security type belongs above this point to
        ' keep the first run in order.
        GALROREN.Common.Helpers.APSV.DataLayer.TemplateFile.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.VATRate.CacheItemList.Clear()
        ' From here the method clears DBUser types, including DAL security, pending email checks,
        ' options, SQL server list, permission and role security. After the call, whatever these
        ' types had in CacheItemList is gone for every session in the process, not only the
        ' caller's. This holds even though the method's name speaks only of process-related cache.
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_Options.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        ' Login session, permission, row security, SQL user checks, two-factor device and
        ' unauthorised session lists are cleared next. They sit after the DBUser group, so an
        ' exception in any earlier line leaves all of them uncleared.
        GALROREN.Common.Helpers.APSV.DataLayer.LoginSession.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.TwoFactorDevice.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        ' DBScheduleJob and WebsiteAction are the last two lines and do not follow the
        ' alphabetical order of the lines before them. They are reached only if every earlier
        ' Clear returns without throwing.
        GALROREN.Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
    End Sub

#End Region

End Class
End Namespace
