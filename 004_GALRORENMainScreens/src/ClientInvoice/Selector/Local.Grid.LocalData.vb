' Holds the cache item behind the selector grid and checks that it is still usable, clearing it
' when the cache no longer exists or has expired.
Imports GALROREN.Common.DAL.Framework

Namespace ClientInvoice.Selector
Friend Module Grid_DATA
	Public Property CacheItem As CacheItem
	Public Function IsValid() As Boolean
		'Requirements.-
		'1.  CacheItem exists.
		'2.  ExpiryDate is in the future.
		'3.  CacheItemID exists.
		If CacheItem Is Nothing Then Return False
		' Or evaluates both sides, so the existence check runs even for an item that has already
		' expired.
		If GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function
End Module
End Namespace
