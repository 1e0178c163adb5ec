Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Security

Namespace Asset_Overview.List
	''' <summary>
	''' Follows AssetCheckIn.List's FILTER_PANEL_DATA (Asset_Overview's own was not shipped).
	''' As module members, each item is shared by every instance of the screen.
	''' </summary>
	Module FILTER_PANEL_DATA

		Public Property LocationID_CACHEITEM As CacheItem
		Public Property ManufactureYear_CACHEITEM As CacheItem

		''' <summary>
		''' Only combos with ReadWrite permission are checked. The check stops at the first failure.
		''' </summary>
		Public Function IsValid(ByVal fields As Fields) As Boolean

			If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If LocationID_CACHEITEM Is Nothing Then
					Return False
				Else
					If Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
						LocationID_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			If fields.ManufactureYearFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If ManufactureYear_CACHEITEM Is Nothing Then
					Return False
				Else
					If Not APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYear_CACHEITEM.CacheItemID) Or ManufactureYear_CACHEITEM.ExpiryDateTime <= Date.Now Then
						ManufactureYear_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			Return True
		End Function

	End Module

End Namespace
