' Empties the in-memory caches of several client-related silos, including ClientBadgeLabel itself,
' after a badge label is saved or deleted. Both methods clear the same seven cache lists, so the
' next Get on any of them goes back to the database rather than returning results from before the
' change.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientBadgeLabel
	Public Class CacheExpiry
		Public Shared Sub ExpireSaveRelatedCache()
      ' Clear empties each BlockingCollection in place, so the next lookup in that silo finds
      ' nothing cached and queries again.
      GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientBadgeLabel.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
		End Sub
		Public Shared Sub ExpireDeleteRelatedCache()
      GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.ClientBadgeLabel.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
      GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
