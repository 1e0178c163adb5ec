' Clears the cached client price list, client price item and future price count entries, so later
' reads query the database again.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientPriceItem_Increment
  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
      APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
      APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
      APSV.DataLayer.ClientPriceItem_FuturePriceCount.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
