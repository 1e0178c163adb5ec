' Keeps the cached lookup lists behind five filter combo boxes and decides whether all of them can
' still be reused. IsValid checks the boxes in a fixed order and skips any box whose permission is
' not Visible. For each visible box, its stored cache item must be set, must still exist in its
' data layer cache, and must not be past its expiry time. The first failing box makes IsValid
' return False, and no later box is examined. The five properties are module-level, so they keep
' their values between calls and every caller shares them.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine_OriginalServiceContract.Details
	Friend Module FILTER_PANEL_DATA

		Public Function IsValid(fields As Fields) As Boolean

			' CHECK PERMISSIONS
			' Check if control is visible by user permissions...  if it is, then check cache
			If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
				' A missing item returns False at once. Nothing needs clearing and the data layer
				' is not queried.
				If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
				' The expiry test uses <=, so an item that expires at 10:00 is already invalid at
				' exactly 10:00.
				If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					' Clearing the stale item means the next call fails at the Nothing check
					' without asking the data layer again.
					ConsignmentClientID_CACHEITEM = Nothing
					Return False
				End If
			End If
			' A box without Visible permission can never cause a False result, even when its cache
			' item is Nothing.
			If CType(fields.OriginalAssetTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
				If OriginalAssetTypeID_CACHEITEM Is Nothing Then Return False
				If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(OriginalAssetTypeID_CACHEITEM.CacheItemID) Or OriginalAssetTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					OriginalAssetTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If CType(fields.OriginalAssetModelIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
				If OriginalAssetModelID_CACHEITEM Is Nothing Then Return False
				If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_InclUnknown.CacheExists(OriginalAssetModelID_CACHEITEM.CacheItemID) Or OriginalAssetModelID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					OriginalAssetModelID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If CType(fields.OriginalManufacturerIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
				If OriginalManufacturerID_CACHEITEM Is Nothing Then Return False
				If Not GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer_InclUnknown.CacheExists(OriginalManufacturerID_CACHEITEM.CacheItemID) Or OriginalManufacturerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					OriginalManufacturerID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If CType(fields.OriginalManufactureYearFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
				If OriginalManufactureYear_CACHEITEM Is Nothing Then Return False
				If Not GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.CacheExists(OriginalManufactureYear_CACHEITEM.CacheItemID) Or OriginalManufactureYear_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					OriginalManufactureYear_CACHEITEM = Nothing
					Return False
				End If
			End If
			' This is reached only when every visible box passed all of its checks.
			Return True
		End Function

		Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Public Property OriginalAssetTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Public Property OriginalAssetModelID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Public Property OriginalManufacturerID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Public Property OriginalManufactureYear_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

	End Module


End Namespace
