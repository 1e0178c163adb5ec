' Tracks the cache handle behind the price review grid; IsValid returns False and clears it when
' missing, absent from the data layer, or expired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace ClientPriceReview.List
	Friend Module Grid_DATA
		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			ElseIf APSV.DataLayer.ClientPriceReview_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then 'check the cache, make sure the item still exists.
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function


	End Module
End Namespace
