' Holds the cache items behind the report file list grid and its filter combo boxes, and checks
' whether they can still be used. Each IsValid returns False when an item is missing, its ID no
' longer exists in the matching data-layer cache, or its expiry time is not later than now. A
' stale item is cleared at the same time.
Namespace ReportFile.List

	Friend Module Grid_DATA

		Public Property CacheItem() As GALROREN.Common.DAL.Framework.CacheItem
		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then
				Return False
			End If

			' Or does not short-circuit, so the cache lookup runs even when the item has already
			' expired.
			If (Not GALROREN.Common.Helpers.APSV.DataLayer.ReportFile.CacheExists(CacheItem.CacheItemID)) _
				Or (Not CacheItem.ExpiryDateTime > Date.Now) Then
				' Clearing the item makes every later call fail at the Nothing check.
				CacheItem = Nothing
				Return False
			End If

			Return True

		End Function

	End Module

	Friend Module FILTER_PANEL_DATA


		Public Property ClientID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
		Public Property ReportTypeID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem


		Public Function IsValid(ByVal fields As Fields) As Boolean

			' A combo box without ReadWrite permission skips its check, so a Nothing item still
			' passes.
			If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
				If ClientID_CACHEITEM Is Nothing Then
					Return False
				End If

				If (Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID)) _
					Or (Not ClientID_CACHEITEM.ExpiryDateTime > Date.Now) Then
					ClientID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.ReportTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
				If ReportTypeID_CACHEITEM Is Nothing Then
					Return False
				End If

				If (Not GALROREN.Common.Helpers.APSV.DataLayer.ReportType.CacheExists(ReportTypeID_CACHEITEM.CacheItemID)) _
					Or (Not ReportTypeID_CACHEITEM.ExpiryDateTime > Date.Now) Then
					ReportTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module

	Public Class SpawnParameters
		Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

		''' <summary>
		''' Assigning Nothing to a Boolean gives False.
		''' </summary>
		Public Property HasSpawnCallValue As Boolean = Nothing Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = Nothing Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
