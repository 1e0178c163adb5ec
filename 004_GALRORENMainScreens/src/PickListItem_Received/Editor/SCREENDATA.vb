' Keeps one shared CacheItem for the editor. IsValid returns False when none is held, and it
' clears the item once its cache entry is gone or its expiry time has passed.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace PickListItem_Received.Editor
	Module SCREENDATA
		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			Dim returnValue As Boolean
			If CacheItem Is Nothing Then
				returnValue = False
			Else
				If (Not APSV.DataLayer.PickListItem.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
					CacheItem = Nothing
					returnValue = False
				Else
					returnValue = True
				End If
			End If
			Return returnValue
		End Function

	End Module
End Namespace
