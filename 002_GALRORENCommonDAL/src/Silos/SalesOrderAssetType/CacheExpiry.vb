' Clears the cache lists of eight data-layer silos whose results can depend on sales order asset
' types. Execute calls it after every run, whether the run succeeded or failed, so the next Get on
' each of these silos goes back to the database.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderAssetType

  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

      '''''''''''''''''''''''''''''''''''''''''''''''''
      ' Clear cache which may be effected by the proc
      '''''''''''''''''''''''''''''''''''''''''''''''''
      APSV.DataLayer.SalesOrder.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
      APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
      ' Emptying this list forces SalesOrderAssetType_List.Get to miss and run its proc again.
      APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
      APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
