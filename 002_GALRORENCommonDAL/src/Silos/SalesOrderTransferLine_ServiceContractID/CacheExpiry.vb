' Clears the cached result lists of 29 DataLayer silos covering assets, sales orders, sales order
' lines, transfer lines and service contracts. The ServiceContractID Execute method calls
' ExpireProcessRelatedCache in its Finally block. As a result, every run of that procedure,
' successful or not, leaves these silos unable to serve an entry cached before the run.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.SalesOrderTransferLine_ServiceContractID
  Public Class CacheExpiry

#Region " ExpireProcessRelatedCache "

    ''' <summary>
    ''' Shared, so the API can call it without an instance. A silo left off this list keeps its
    ''' cached entries after the procedure runs.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
      DataLayer.Asset_Search.CacheItemList.Clear()
      DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
      DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
      DataLayer.SalesOrder.CacheItemList.Clear()
      DataLayer.SalesOrder_Add.CacheItemList.Clear()
      DataLayer.SalesOrder_List.CacheItemList.Clear()
      DataLayer.SalesOrder_Report.CacheItemList.Clear()
      DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
      DataLayer.SalesOrder_Search.CacheItemList.Clear()
      DataLayer.SalesOrderLine.CacheItemList.Clear()
      DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
      DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
      DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_List.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
      DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
      DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
      ' Includes the SalesOrderTransferLine_List silo, whose cached items ApplyLinq filters by
      ' asset type.
      DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
      DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()

    End Sub

#End Region

  End Class
End Namespace
