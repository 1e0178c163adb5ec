' Moves data between the spawn parameters, Fields and the grid. RefreshControls copies the
' incoming asset ID, stock flag, location and search text into Fields. Refresh_Grid sets the
' grid's permissions and runs the asset search with the search text and asset ID.
Imports RalnoRo

Namespace Asset.Selector
Public Class DataBinder
	Public Property IsDirty As Boolean = False
	Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		Me.IsDirty = False
	End Sub

	Public Sub Refresh_Grid()
		With _cfg.Fields
			' ASSIGN GRID PERMISSIONS
			.Grid.ControlPermissions.ResetState()
			' With no ID, no search text and no display-on-load, the grid is read-only and no
			' query runs; otherwise the grid is enabled and searched.
			If Not .AssetID.HasValue And .SearchTextBox.Value Is Nothing And Not _cfg.IsDisplayOnLoad Then
				.Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.DisabledReadOnly
			Else
				.Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.EnabledForAll
				If .AssetID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse _cfg.IsDisplayOnLoad Then
					Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.Asset_Search.Get(.SearchTextBox.Value, .AssetID)
					' A failed search result is thrown as a ScreenDataException, which the
					' caller's Catch turns into abort-and-close.
					If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False)
					.Grid.RefreshGrid(Grid_DATA.CacheItem.Data)
					' On first load with a preset ID, a found row is selected and its full name
					' fills the search box. If no row came back, the text is cleared and the
					' search handler runs, which can clear AssetID and reload the grid.
					If .AssetID.HasValue AndAlso Not _cfg.IsInitialised Then
						If .Grid.CurrentRow IsNot Nothing Then
							.Grid.SelectRow(.AssetID.Value)
							.SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.AssetFullName)
						Else
							.SearchTextBox.Value = Nothing
							_cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
						End If
					End If
				End If
			End If
			.Grid.ApplyPermissionType()

		End With
	End Sub

	Public Sub RefreshControls()
		With _cfg.Fields
			' Events are suppressed so that setting SearchTextBox.Value does not start the search
			' handlers while the controls are loading.
			WinForms.Settings.WFSV.IsSuppressEvents = True
			If Not _cfg.IsInitialised Then
				.AssetFullName = Nothing
				.AssetID = Nothing
				.IsInStock = False
				.LocationID = Nothing
				.SearchTextBox.Value = Nothing
			End If

			' The spawn values overwrite these fields on every call, after the first-show reset
			' above.
			.AssetID = _cfg.SpawnParameters.AssetID
			.IsInStock = _cfg.SpawnParameters.IsInStock
			.LocationID = _cfg.SpawnParameters.LocationID
			.SearchTextBox.Value = _cfg.SpawnParameters.Search

			WinForms.Settings.WFSV.IsSuppressEvents = False
			Me.IsDirty = False
		End With
	End Sub

End Class
End Namespace
