Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace ErrorLog.List
	''' <summary>
	''' The loaded error log rows and the error types of the filter. Written after AssetCheckIn.List's.
	''' </summary>
	Module Grid_DATA
		''' <summary>
		''' The cached load for the error log grid; Nothing means there is no usable cache.
		''' </summary>
		Public Property CacheItem As CacheItem

		''' <summary>
		''' Returns True only when an item is set, the data layer still holds its cache ID and the
		''' expiry is later than now. On failure it clears CacheItem, so the next call fails at the
		''' first check.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			If Not APSV.DataLayer.ErrorLog.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module

	Module FILTER_PANEL_DATA
		Public Property ErrorTypeID_CACHEITEM As CacheItem

		Public Function IsValid(ByVal fields As Fields) As Boolean
			' The cache is checked only when the error type combo box is ReadWrite; under any
			' other permission this returns True even with no item set.
			If fields.ErrorTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If ErrorTypeID_CACHEITEM Is Nothing Then Return False
				If Not APSV.DataLayer.ErrorType.CacheExists(ErrorTypeID_CACHEITEM.CacheItemID) Or ErrorTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ErrorTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			Return True
		End Function
	End Module
End Namespace
