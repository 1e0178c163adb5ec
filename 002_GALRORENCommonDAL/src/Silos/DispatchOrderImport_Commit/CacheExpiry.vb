Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DispatchOrderImport_Commit

	''' <summary>
	''' Contains the static class that expires process related cache, if required.
	''' </summary>
	Public Class CacheExpiry
		''' <summary>
		''' Purges the process related cache.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			'Asset
			GALROREN.Common.Helpers.APSV.DataLayer.Asset.CacheItemList.Clear()

			'Asset_DispatchOrderProcessing
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()

			'Asset_DispatchPalletList
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()

			'Asset_Editor
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheItemList.Clear()

			'Asset_Export
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_Export.CacheItemList.Clear()

			'Asset_List
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_List.CacheItemList.Clear()

			'Asset_MissingStockLocationID
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()

			'Asset_OverviewList
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()

			'Asset_Query
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_Query.CacheItemList.Clear()

			'Asset_Search
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheItemList.Clear()

			'Asset_SimpleSearch
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()

			'Asset_StockCageList
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()

			'Asset_StockTakeSearch
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()

			'Asset_StocktakeSimpleSearch
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()

			'Asset_Web
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_Web.CacheItemList.Clear()

			'Asset_WebList
			GALROREN.Common.Helpers.APSV.DataLayer.Asset_WebList.CacheItemList.Clear()

			'AssetCheckIn_ByUniqueIdentifier
			GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()

			'AssetCheckIn_List
			GALROREN.Common.Helpers.APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()

			'AssetEvent
			GALROREN.Common.Helpers.APSV.DataLayer.AssetEvent.CacheItemList.Clear()

			'AssetModel_ForeignAssetDecisionInProgress
			GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()

			'AssetModel_RepatAssetDecisionInProgress
			GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()

			'AssetPreCheckInItem_ExportList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()

			'AssetPreCheckInItem_FullList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()

			'AssetPreCheckInItem_Search
			GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()

			'AssetPreCheckInItem_SummaryList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()

			'AssetServiceFile
			GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()

			'AssetServiceItem
			GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()

			'AssetServiceItem_List
			GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()

			'AssetStatus_CurrentList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()

			'AssetStorage_List
			GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()

			'AssetStorage_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()

			'AssetStorage_Summary_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()

			'AssetStorage_SummaryList
			GALROREN.Common.Helpers.APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()

			'AssetType_ForeignAssetDecisionInProgress
			GALROREN.Common.Helpers.APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()

			'AssetType_RepatAssetDecisionInProgress
			GALROREN.Common.Helpers.APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()

			'ClientInvoiceLine
			GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()

			'ClientInvoiceLine_AssetActivity
			GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()

			'ClientInvoiceLine_ExportList
			GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()

			'ClientInvoiceLine_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()

			'ClientSIMIMEI
			GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()

			'ConsignmentClient_RepatAssetDecisionInProgress
			GALROREN.Common.Helpers.APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()

			'DestructionCertificate_AssetList
			GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()

			'DestructionCertificate_List
			GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()

			'DestructionCertificate_WebList
			GALROREN.Common.Helpers.APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()

			'DispatchLoad
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad.CacheItemList.Clear()

			'DispatchLoad_List
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()

			'DispatchLoad_SimpleList
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()

			'DispatchOrder_ByDispatchLoadID
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()

			'DispatchOrder_DispatchList
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()

			'DispatchOrder_StockCageValidate
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()

			'DispatchOrderAssetType
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()

			'DispatchOrderAssetType_List
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()

			'DispatchOrderStockLocation_LayerList
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()

			'DispatchOrderStockLocation_List
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()

			'DispatchOrderStockLocation_StockCageFullList
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()

			'DispatchOrderStockLocation_StockCageList
			GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()

			'Movement_AssetList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()

			'Movement_CheckInMovedFromConveyorList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()

			'Movement_CheckInMovedFromConveyorWebList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()

			'Movement_DispatchOrderProcessedList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()

			'Movement_DispatchOrderProcessedWebList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()

			'Movement_DispatchPalletList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()

			'Movement_List
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_List.CacheItemList.Clear()

			'Movement_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()

			'Movement_StockCageAssetList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()

			'Movement_StocktakeList
			GALROREN.Common.Helpers.APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()

			'PickListItem_DispatchOrderStockLocation
			GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()

			'RepatAssetAction_ValidImport
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()

			'SalesOrder
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()

			'SalesOrder_Add
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()

			'SalesOrder_List
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()

			'SalesOrder_Report
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()

			'SalesOrder_SalesOrderLoadList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()

			'SalesOrder_Search
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()

			'SalesOrderLine
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()

			'SalesOrderLine_AdditionalAsset_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()

			'SalesOrderLine_AssetMatchTypeID
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()

			'SalesOrderLine_AssetSerialNoList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()

			'SalesOrderLine_AssetServiceItem
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()

			'SalesOrderLine_AuditTrail
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()

			'SalesOrderLine_ByAssetID
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()

			'SalesOrderLine_ByDispatchLoadID
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()

			'SalesOrderLine_ByDispatchOrderID
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()

			'SalesOrderLine_CheckedInList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()

			'SalesOrderLine_CheckedInWebList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()

			'SalesOrderLine_CheckInChangeList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()

			'SalesOrderLine_CheckInEditor
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()

			'SalesOrderLine_ConveyorList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()

			'SalesOrderLine_Destroyed_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()

			'SalesOrderLine_DestructionApprovalList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()

			'SalesOrderLine_DestructionApproved_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()

			'SalesOrderLine_DestructionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()

			'SalesOrderLine_DispatchApprovalList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()

			'SalesOrderLine_DispatchApproved_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()

			'SalesOrderLine_Dispatched_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()

			'SalesOrderLine_ExpectedAsset_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()

			'SalesOrderLine_FailedInWarranty_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()

			'SalesOrderLine_FailedNonWarranty_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()

			'SalesOrderLine_FailedOutWarranty_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()

			'SalesOrderLine_FailedUnknownWarranty_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetActionText
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetConfirmedList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetConfirmedSummaryList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetDecisionInProgressList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetDecisionReviewList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetDispatchDestructionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetPendingList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()

			'SalesOrderLine_ForeignAssetPendingSummaryList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()

			'SalesOrderLine_InvalidServiceContractList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()

			'SalesOrderLine_IsCheckedInServiceContractReq
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()

			'SalesOrderLine_IsCheckedInServiceContractReqSummary
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()

			'SalesOrderLine_LastCheckedIn
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()

			'SalesOrderLine_List
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()

			'SalesOrderLine_MissingFileRefID
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()

			'SalesOrderLine_MoreWorkReq
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()

			'SalesOrderLine_OperativeDestructionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()

			'SalesOrderLine_OperativeProcessingList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()

			'SalesOrderLine_OperativeSummarySubTotalList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()

			'SalesOrderLine_OperativeSummaryTotalList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()

			'SalesOrderLine_OriginalServiceContractList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()

			'SalesOrderLine_ProcessingCheckInPhotoList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()

			'SalesOrderLine_ProcessingComplete_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()

			'SalesOrderLine_ProcessingDestructionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()

			'SalesOrderLine_ProcessingForeignAssetDecisionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()

			'SalesOrderLine_ProcessingSearch
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()

			'SalesOrderLine_ProcessingStocktakeAssetList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()

			'SalesOrderLine_ProcessingSummaryList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()

			'SalesOrderLine_QuarantineList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()

			'SalesOrderLine_ReceivedAsset_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()

			'SalesOrderLine_RepatAllOwnerEmailList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()

			'SalesOrderLine_RepatAssetActionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()

			'SalesOrderLine_RepatAssetActionText
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()

			'SalesOrderLine_RepatAssetDecisionInProgressList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()

			'SalesOrderLine_RepatAssetDecisionReviewList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()

			'SalesOrderLine_RepatAssetDispatchDestructionList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()

			'SalesOrderLine_RepatList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()

			'SalesOrderLine_Repatriated_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()

			'SalesOrderLine_RepatriationTransferList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()

			'SalesOrderLine_RepatSummaryList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()

			'SalesOrderLine_ServiceContractID
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()

			'SalesOrderLine_ServiceContractTransferList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()

			'SalesOrderLine_SimpleList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()

			'SalesOrderLine_StockLayerStockLocationEditor
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()

			'SalesOrderLine_Stored_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()

			'SalesOrderLine_Summary_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()

			'SalesOrderLine_TriageAsset_ReportList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()

			'SalesOrderLine_UndoDispatchApprovalList
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()

			'SalesOrderLine_Validate
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()

			'SalesOrderLine_WebAuditTrail
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()

			'SalesOrderLineFile
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()

			'SalesOrderTransferLine_List
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()

			'ServiceContract
			GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()

			'ServiceContract_BySalesOrderID
			GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()

			'ServiceContract_List
			GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()

			'ServiceContract_SimpleList
			GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()

			'SIMIMEI_RecoveryList
			GALROREN.Common.Helpers.APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()

			'StockLocation_DeliveryPalletCheckIn
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()

			'StockLocation_DeliveryPalletList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()

			'StockLocation_DispatchLayerList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()

			'StockLocation_DispatchLayerSimpleList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()

			'StockLocation_DispatchPallet
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()

			'StockLocation_DispatchPalletIsCompleteOrClosedList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()

			'StockLocation_DispatchPalletList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()

			'StockLocation_HandlingUnit
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()

			'StockLocation_HandlingUnitList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()

			'StockLocation_ItemList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()

			'StockLocation_ItemReportList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()

			'StockLocation_StockCage
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()

			'StockLocation_StockCageByHandlingUnitList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()

			'StockLocation_StockCageList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()

			'StockLocation_StockCageMixedAssetList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()

			'StockLocation_StockCageSimpleList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()

			'StockLocation_StockLayerList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()

			'StockLocation_StockLayerSimpleList
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()

			'StockLocation_SuggestedDispatchPallet
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()

			'StockLocation_SuggestedStockCageByAssetID
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()

			'StockLocation_SuggestedStockCageCheckIn
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()

			'StockLocation_Summary
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()

			'StockLocation_Validate
			GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()

			'StocktakeAsset
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()

			'StocktakeAsset_FullList
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()

			'StocktakeAssetAudit
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()

			'StocktakeStockLocation
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()

			'StocktakeStockLocation_DispatchPalletList
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()

			'StocktakeStockLocation_StockCageList
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()

			'StocktakeStockLocation_StocktakeAssetCount
			GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()

			'UndoRepatAssetAction_ValidImport
			GALROREN.Common.Helpers.APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()

		End Sub
	End Class
End Namespace
