' Holds the editor's shared cached item and reports whether it is still usable, dropping it once
' the data layer lacks it or it expires.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace StocktakeItem.Editor

	Friend Module SCREENDATA

		Public Property CacheItem As DAL.Framework.CacheItem

		Public Function IsValid() As Boolean


			If CacheItem Is Nothing Then Return False
			' An expiry equal to now counts as expired. Clearing the item makes later calls return
			' False at the first check.
			If Not APSV.DataLayer.StocktakeItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

				CacheItem = Nothing
				Return False

			End If

			Return True

		End Function


	End Module

End Namespace
