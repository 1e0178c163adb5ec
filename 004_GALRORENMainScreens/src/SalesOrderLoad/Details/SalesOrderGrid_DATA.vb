' Shared cache handle for the sales order grid; IsValid returns True only while the data layer
' holds the entry and it has not expired, and otherwise clears it.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace SalesOrderLoad.Details
Module SalesOrderGrid_DATA
	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		If Not APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

End Module
End Namespace
