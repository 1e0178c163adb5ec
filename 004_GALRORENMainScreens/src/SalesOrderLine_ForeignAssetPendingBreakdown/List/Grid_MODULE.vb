' Keeps module-level cache handles for the list grid and its filter combo boxes, plus the spawn
' parameters used to open the list with a preset filter. Each IsValid checks that a stored cache
' item still exists in the data layer and has not expired. When it is stale, IsValid clears the
' handle and returns False so callers know to reload. Filter caches are checked only for combo
' boxes whose permission is INCLUDE.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports DataLayer = GALROREN.Common.Helpers.APSV.DataLayer

Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List

	Module Grid_DATA

		Property CacheItem As DAL.Framework.CacheItem

		Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False
			' Or does not short-circuit, so CacheExists runs even when the expiry test alone would
			' fail. An expiry equal to the current time counts as expired.
			If Not DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				' Clearing the handle makes the next call return False at the Nothing check
				' without querying the data layer.
				CacheItem = Nothing
				Return False
			End If
			Return True

		End Function

	End Module

	Module FILTER_PANEL_DATA

		Property ConsignmentClientID_CACHEITEM As DAL.Framework.CacheItem
		Property ForeignAssetStatusID_CACHEITEM As DAL.Framework.CacheItem
		Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
		Property LocationID_CACHEITEM As DAL.Framework.CacheItem

		Function IsValid(fields As Fields) As Boolean

			' Filters whose permission is not INCLUDE are skipped, so a missing cache for such a
			' combo never makes the panel invalid.
			If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.INCLUDE Then
				If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
				If Not DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ConsignmentClientID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.ForeignAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.INCLUDE Then
				If ForeignAssetStatusID_CACHEITEM Is Nothing Then Return False
				If Not DataLayer.ForeignAssetStatus.CacheExists(ForeignAssetStatusID_CACHEITEM.CacheItemID) Or ForeignAssetStatusID_CACHEITEM.ExpiryDateTime <=
					Date.Now Then
					ForeignAssetStatusID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.INCLUDE Then
				If AssetTypeID_CACHEITEM Is Nothing Then Return False
				If Not DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					AssetTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.INCLUDE Then
				If LocationID_CACHEITEM Is Nothing Then Return False
				If Not DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					LocationID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Reached only when every included filter has a live cache; with no included filters
			' the panel is valid.
			Return True

		End Function

	End Module

	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _ConsignmentClientID As Integer? = Nothing
		Public Property ConsignmentClientID As Integer?
			Get
				Return _ConsignmentClientID
			End Get
			Set(ByVal value As Integer?)
				' A value raises both flags, but setting Nothing later leaves earlier True flags
				' unchanged.
				_ConsignmentClientID = value
				If value.HasValue Then HasSpawnCallValue = True
				If value.HasValue Then HasVisibleFilterSpawnCallValue = True
			End Set
		End Property

	End Class

End Namespace
