Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientTypeItem_IsSelected

  ''' <summary>
  ''' Holds only a shared routine and no state, so callers use it through the class name without
  ''' creating an instance.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Empties every cached list named below so the next lookup of each one reads fresh data
    ''' instead of results held from before processing. A cached list not named here keeps its
    ''' entries. A new cached query over assets, clients, invoices, sales orders, stock locations,
    ''' movements or service contracts therefore needs its own Clear line here, or it will keep
    ''' returning results from before processing. No Try block surrounds the calls, so if one Clear
    ''' throws, the sub stops there and every list after it keeps its old entries.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' Entries are grouped by the type name before the underscore: Asset, Client, ClientInvoice,
      ' SalesOrder, SalesOrderLine, StockLocation and so on. Putting a new line inside its group
      ' makes a missing or doubled entry easy to spot.
      APSV.DataLayer.Asset.CacheItemList.Clear
      ' The lines below are in alphabetical order by full class name, ignoring case, with the
      ' underscore sorting before any letter. So every Asset_ entry comes before AssetEvent, and
      ' ServiceContract_List comes before ServiceContractAssignment. Placing a new line at its
      ' sorted spot means a doubled entry shows up as two matching neighbours.
      APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear
      APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear
      APSV.DataLayer.Asset_Editor.CacheItemList.Clear
      APSV.DataLayer.Asset_Export.CacheItemList.Clear
      APSV.DataLayer.Asset_List.CacheItemList.Clear
      APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear
      APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear
      APSV.DataLayer.Asset_Query.CacheItemList.Clear
      APSV.DataLayer.Asset_Search.CacheItemList.Clear
      APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear
      APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear
      APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear
      ' AssetEvent, AssetModel_ByServiceContract and the AssetStorage_ entries follow the whole
      ' Asset_ run because their names go on with a letter rather than an underscore. A new
      ' AssetStorage_ list therefore belongs with the other AssetStorage_ lines, not beside
      ' Asset_List.
      APSV.DataLayer.AssetEvent.CacheItemList.Clear
      APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear
      APSV.DataLayer.AssetStorage_List.CacheItemList.Clear
      APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear
      APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear
      ' Client and ClientInvoice are sorted as separate runs even though one name begins with the
      ' other. ClientInvoiceLine_ entries come straight after the ClientInvoice_ entries and are
      ' cleared in the same pass.
      APSV.DataLayer.Client.CacheItemList.Clear
      APSV.DataLayer.Client_List.CacheItemList.Clear
      APSV.DataLayer.Client_OwnerInclIndustryList.CacheItemList.Clear
      APSV.DataLayer.Client_OwnerList.CacheItemList.Clear
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear
      APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear
      APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear
      APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear
      ' ClientTypeItem_GridList is the only ClientTypeItem list this sub clears, even though the
      ' class sits in a ClientTypeItem namespace. Any other cached ClientTypeItem list keeps its
      ' entries unless a line is added next to this one.
      APSV.DataLayer.ClientTypeItem_GridList.CacheItemList.Clear
      ' The entries from here through RepatAssetDecision cover conveyor output, dispatch-order
      ' validation, model groups and movements. The set cleared is therefore wider than the entity
      ' kinds the summary above lists, and a new cached list of any of these kinds also needs its
      ' own line.
      APSV.DataLayer.ConveyorOutput.CacheItemList.Clear
      APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear
      APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear
      APSV.DataLayer.ModelGroup.CacheItemList.Clear
      APSV.DataLayer.ModelGroup_SimpleList.CacheItemList.Clear
      APSV.DataLayer.ModelGroupItem.CacheItemList.Clear
      ' Movement lists run from AssetList to StocktakeList. Ignoring case, StockCageAssetList
      ' sorts before StocktakeList because 'c' comes before 't'.
      APSV.DataLayer.Movement_AssetList.CacheItemList.Clear
      APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear
      APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear
      APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear
      APSV.DataLayer.Movement_List.CacheItemList.Clear
      APSV.DataLayer.Movement_ReportList.CacheItemList.Clear
      APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear
      APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear
      APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear
      APSV.DataLayer.SalesOrder.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear
      APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear
      ' SalesOrderLine is the largest run, with 41 entries, more than any other prefix in this
      ' sub. A new list whose name starts with SalesOrderLine_ belongs between this line and
      ' SalesOrderTransferLine_List.
      APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear
      ' The Confirmed and Pending foreign-asset lists each have a matching Summary entry. A new
      ' foreign-asset state that has both a detail list and a summary list needs a Clear line for
      ' each one.
      APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear
      ' The Repat entries sort ignoring case, so RepatList comes before RepatriationTransferList,
      ' which comes before RepatSummaryList. A case-sensitive sort would put RepatSummaryList
      ' first, so match the case-insensitive order when inserting a line here.
      APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear
      APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear
      ' SalesOrderTransferLine_List comes after the whole SalesOrderLine run because, after the
      ' shared SalesOrder prefix, 'T' follows 'L'.
      APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear
      ' ServiceContract and ServiceContractAssignment are two separate runs, each with a base list
      ' and its own _List entry.
      APSV.DataLayer.ServiceContract.CacheItemList.Clear
      APSV.DataLayer.ServiceContract_List.CacheItemList.Clear
      APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear
      APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear
      APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear
      ' The StockLocation run has no entry for the bare StockLocation class, unlike Asset, Client
      ' or SalesOrder. Only the named StockLocation_ variants are emptied here.
      APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear
      APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear
      APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear
      APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
      ' StocktakeAsset sorts after every StockLocation_ entry because, ignoring case, its sixth
      ' letter 't' follows 'L'. Names beginning with Stockt go after this line.
      APSV.DataLayer.StocktakeAsset.CacheItemList.Clear

    End Sub

  End Class

End Namespace
