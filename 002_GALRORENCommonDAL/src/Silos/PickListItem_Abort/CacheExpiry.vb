' Clears the cache lists of four pick list related silos on the shared data layer, leaving none of
' their earlier cached entries in place.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickListItem_Abort
	Public Class CacheExpiry
		Public Shared Sub ExpireProcessRelatedCache()
			GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
