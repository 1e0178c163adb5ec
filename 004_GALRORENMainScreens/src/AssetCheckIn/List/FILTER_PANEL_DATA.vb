' Holds one shared cache handle for each filter combo box on the asset check-in list and decides
' whether all of them can still be used. IsValid checks the five combos in a fixed order, and it
' checks a combo only when that combo's current permission is ReadWrite. A checked handle must be
' set, must still exist in its data-layer cache and must not have reached its expiry time. The
' first failure returns False, and a stale handle is also cleared, so a caller must store a fresh
' handle before a later call can pass.
Imports GALROREN.Common.DAL.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Services.Base
Imports Telerik.WinControls.UI
Imports RalnoRo.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Forms.Grid
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Validators
Imports GALROREN.Common.DAL.SQLServer.Utility

Namespace AssetCheckIn.List
	Module FILTER_PANEL_DATA

		''' <summary>
		''' Module properties are shared, so every caller in the process reads and replaces the same
		''' handles.
		''' </summary>
		Public Property FilterConveyorStatusID_CACHEITEM As CacheItem
		Public Property AssetTypeID_CACHEITEM As CacheItem
		Public Property AssetModelID_CACHEITEM As CacheItem
		Public Property BadgeClientID_CACHEITEM As CacheItem
		Public Property LabelClientID_CACHEITEM As CacheItem

#Region "Must all be valid to spawn."

		''' <summary>
		''' Combos without ReadWrite permission are skipped, so if none of them is ReadWrite the
		''' result is True without any cache lookup.
		''' </summary>
		Public Function IsValid(ByVal fields As Fields) As Boolean

			If fields.FilterConveyorStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If FilterConveyorStatusID_CACHEITEM Is Nothing Then
					Return False
				Else
					' An expiry equal to the current time counts as stale; for example, an expiry
					' of 10:00:00 checked at exactly 10:00:00 fails.
					If Not APSV.DataLayer.ConveyorStatus.CacheExists(FilterConveyorStatusID_CACHEITEM.CacheItemID) Or FilterConveyorStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
						' Clearing the handle makes the next call fail at the Nothing check
						' instead of querying the cache again.
						FilterConveyorStatusID_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If AssetTypeID_CACHEITEM Is Nothing Then
					Return False
				Else
					If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
						AssetTypeID_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If AssetModelID_CACHEITEM Is Nothing Then
					Return False
				Else
					If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
						AssetModelID_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			If fields.BadgeClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If BadgeClientID_CACHEITEM Is Nothing Then
					Return False
				Else
					' The badge and label client combos both look in the Client_OwnerList cache,
					' but each keeps its own handle and expiry.
					If Not APSV.DataLayer.Client_OwnerList.CacheExists(BadgeClientID_CACHEITEM.CacheItemID) Or BadgeClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
						BadgeClientID_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			If fields.LabelClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
				If LabelClientID_CACHEITEM Is Nothing Then
					Return False
				Else
					If Not APSV.DataLayer.Client_OwnerList.CacheExists(LabelClientID_CACHEITEM.CacheItemID) Or LabelClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
						LabelClientID_CACHEITEM = Nothing
						Return False
					End If
				End If
			End If
			Return True
		End Function

#End Region

	End Module

End Namespace
