' Keeps one module-wide cache entry and checks that the data layer still holds it and that it has
' not expired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers


Namespace SalesOrderLine_Processing.Selector
Module Grid_DATA

	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then
			Return False
		ElseIf (APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
			' Clearing a stale entry means later checks return False at once, without asking the
			' data layer again.
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

End Module
End Namespace
