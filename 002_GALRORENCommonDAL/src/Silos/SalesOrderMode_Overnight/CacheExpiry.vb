' Empties the cached result lists of four other silos held by the shared data layer. Execute calls
' this after every overnight run, so those silos keep no entries from before the process.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderMode_Overnight
  Public Class CacheExpiry

    'all reports expected to be affected by sp usp_ProcessSalesOrderMode_Overnight
    Public Shared Sub ExpireProcessRelatedCache()

      APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
      APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
