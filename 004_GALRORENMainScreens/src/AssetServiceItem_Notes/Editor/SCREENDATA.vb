' Holds the single cached record for the notes editor, shared by DataBinder and Configuration.
Imports GALROREN.Common.Helpers

Namespace AssetServiceItem_Notes.Editor
	Friend Module SCREENDATA

		Private _CacheItem As Common.DAL.Framework.CacheItem
		Public Property CacheItem As Common.DAL.Framework.CacheItem
			Get
				Return _CacheItem
			End Get
			Set(value As Common.DAL.Framework.CacheItem)
				_CacheItem = value
			End Set
		End Property

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' A cache item stays valid only while the data layer still holds it and it has not
			' expired. Otherwise it is dropped here.
			If Not APSV.DataLayer.AssetServiceItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
