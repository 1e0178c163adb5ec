' Loads the search fields from the spawn parameters and fills the asset grid from
' Asset_StocktakeSimpleSearch. On the first refresh, Configuration.Refresh calls RefreshControls
' before Refresh_Grid, so the query sees the spawned asset, search text and stock location.
Imports RalnoRo.WinForms.Settings

Namespace Asset_StocktakeSimple.Selector
	Public Class DataBinder
		Public Property IsDirty As Boolean = False
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Initialises a new instance of the <see cref="DataBinder" /> class.
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		Public Sub Refresh_Grid()
			With _cfg.Fields
				.Grid.ControlPermissions.ResetState()
				' With no asset, no search text and IsDisplayOnLoad off, the grid gets
				' NoPermission and no query runs.
				If Not .AssetID.HasValue And .SearchTextBox.Value Is Nothing And Not _cfg.IsDisplayOnLoad Then
					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.NoPermission
				Else
					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					If .AssetID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse _cfg.IsDisplayOnLoad Then
						Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.Asset_StocktakeSimpleSearch.Get(.SearchTextBox.Value, .AssetID, .StocktakeStockLocationID)
						' A failed lookup is raised as ScreenDataException, which the calling
						' handlers turn into abort-and-close.
						If Not Grid_DATA.CacheItem.Success Then
							Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
						End If
						.Grid.RefreshGrid(Grid_DATA.CacheItem.Data)
						' Only before ShowScreen sets IsInitialised: the spawned asset's row is
						' selected and its serial shown; if that row is missing, the box is
						' cleared and the search handler runs again.
						If .AssetID.HasValue AndAlso Not _cfg.IsInitialised Then
							.Grid.SelectRow(.AssetID.Value)
							If .Grid.CurrentRow IsNot Nothing Then
								.SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.AssetSerialNo)
							Else
								.SearchTextBox.Value = Nothing
								_cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
							End If
						End If
					End If
				End If
				' Applies the runtime permission chosen above, after ResetState cleared the
				' previous one.
				.Grid.ApplyPermissionType()
			End With
		End Sub

		Public Sub RefreshControls()
			With _cfg.Fields
				WFSV.IsSuppressEvents = True
				If Not _cfg.IsInitialised Then
					.AssetID = Nothing
					.AssetSerialNo = Nothing
					.StocktakeStockLocationID = Nothing
					.SearchTextBox.Value = Nothing
				End If
				' These spawn values are assigned on every call, so the reset above only lastingly
				' clears AssetSerialNo.
				.AssetID = _cfg.SpawnParameters.AssetID
				.SearchTextBox.Value = _cfg.SpawnParameters.Search
				.StocktakeStockLocationID = _cfg.SpawnParameters.StocktakeStockLocationID
				WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub
	End Class
End Namespace
