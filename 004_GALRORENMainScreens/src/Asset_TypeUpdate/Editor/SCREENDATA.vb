' Holds the cached asset record and asset type list as module-level state shared by Configuration
' and DataBinder, and decides whether that cache is still usable. State pairs Add and Edit flags
' in a read-only structure.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos.Asset_Editor


Namespace Asset_TypeUpdate.Editor
	Module SCREENDATA

		Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
		Public Property NewAssetTypeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Returns False, and clears the stale item, when either cache entry no longer exists in
		''' the data layer or has expired. A missing type list alone does not fail the check.
		''' </summary>
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			End If

			If APSV.DataLayer.Asset_Editor.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			If NewAssetTypeIDComboBox_CACHEITEM IsNot Nothing Then
				If APSV.DataLayer.AssetType_SimpleList.CacheExists(NewAssetTypeIDComboBox_CACHEITEM.CacheItemID) = False Or NewAssetTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					NewAssetTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			'All OK
			Return True

		End Function

	End Module

	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean)
			Me.Add = Add
			Me.Edit = Edit
		End Sub
	End Structure

End Namespace
