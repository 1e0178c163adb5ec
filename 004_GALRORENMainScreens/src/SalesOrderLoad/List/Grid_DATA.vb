Imports GALROREN.Common

Namespace SalesOrderLoad.List
	Module Grid_DATA
		Public Property CacheItem As Common.DAL.Framework.CacheItem

		''' <summary>
		''' RETURNS FALSE WHEN NO SNAPSHOT IS HELD, IT NO LONGER EXISTS, OR ITS EXPIRY IS AT OR
		''' BEFORE NOW.
		''' </summary>
		Public Function IsValid() As Boolean
			' IF THE CACHE ITEM IS NOTHING THEN
			If CacheItem Is Nothing Then
				Return False
			End If

			' IF ANY DATA HAS BEEN DELETED FROM THE CACHED SNAPSHOT THEN
			If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLoad_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			' RETURN THE VALID RESULT
			Return True
		End Function
	End Module
End Namespace
