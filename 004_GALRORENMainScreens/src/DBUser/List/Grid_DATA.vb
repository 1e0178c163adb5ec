Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace DBUser.List
	''' <summary>
	''' The loaded users and the roles of the filter. Written after ErrorLog.List's.
	''' </summary>
	Module Grid_DATA
		Public Property CacheItem As CacheItem

		''' <summary>
		''' Returns False when nothing is cached, and clears and rejects an item that the data layer
		''' no longer holds or whose expiry time has passed.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			If Not APSV.DataLayer.DBUser_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module

	Module FILTER_PANEL_DATA
		Public Property UserRoleID_CACHEITEM As CacheItem

		Public Function IsValid(ByVal fields As Fields) As Boolean
			' Only a ReadWrite role combo box needs the cached roles; with any other permission
			' the filter data counts as valid without checking the cache.
			If fields.UserRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If UserRoleID_CACHEITEM Is Nothing Then Return False
				If Not APSV.DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) Or UserRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					UserRoleID_CACHEITEM = Nothing
					Return False
				End If
			End If
			Return True
		End Function
	End Module
End Namespace
