' Clears cached read results that a model group item change can make stale, covering this silo and
' related asset model, manufacturer, model group, sales order line and stock location lookups.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ModelGroupItem

    Public Class CacheExpiry

        ''' <summary>
        ''' Both methods clear the same eight lists in full rather than by key, so the next Get on
        ''' any of them queries the database again.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
            APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
            APSV.DataLayer.ModelGroup.CacheItemList.Clear()
            APSV.DataLayer.ModelGroup_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
            APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
            APSV.DataLayer.ModelGroup.CacheItemList.Clear()
            APSV.DataLayer.ModelGroup_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
