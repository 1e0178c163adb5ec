' Business-logic handlers for the stocktake details screen's grids. All state goes through _cfg,
' which holds the screen's fields, its data binder and an abort flag. The RefreshState_ methods
' share one sequence: reset the permissions, set the StatePermissionType values from the GetState
' flags, then apply the column permissions. Within each grid's handlers, GridChanged recomputes a
' row's IsValid flag before refreshing control permissions, CellEditorInitialised puts the
' screen's StocktakeID on new rows, and ButtonClick opens related screens or deletes rows.
' Exceptions in the state refreshers are turned into an abort-and-close through _cfg.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms
Imports GALROREN.Main.MainFormHelpers
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace Stocktake.Details

Partial Public Class BusinessLogic

	''' <summary>
	''' Loads the stock location movement grid only when it is needed. The grid's dependency
	''' permission follows whether the tab filters are valid: Full when they are, None when they are
	''' not.
	''' </summary>
	Public Sub RefreshGrids_StockLocationMovementTab(sender As Object, e As EventArgs)
		' Returns without doing anything while a tab-filter refresh is running or filter events
		' are still pending, so the grid is not loaded from half-updated filters.
		If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
			Exit Sub
		End If

		' With invalid filters the grid is cleared and locked rather than queried.
		If _cfg.DataBinder.StockLocationMovementTabFilters_IsValid Then

			' Initialise runs only once per grid; later calls skip it because of the IsInitialised
			' check.
			If Not _cfg.Fields.StockLocationMovementGrid.IsInitialised Then
				_cfg.Fields.StockLocationMovementGrid.Initialise()
			End If

			' Data is reloaded in three cases: on the screen's first pass, when the grid has
			' unsaved edits, or when the cached grid data is no longer valid. Otherwise the rows
			' already loaded are kept.
			If _cfg.IsInitialised = False OrElse _cfg.Fields.StockLocationMovementGrid.IsDirty OrElse Not StockLocationMovementGrid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_StockLocationMovementGrid()
				_cfg.Fields.StockLocationMovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Full

			End If
		Else
			' Clears the rows and sets the dependency permission to None, which hides or disables
			' the grid until the filters become valid again.
			_cfg.Fields.StockLocationMovementGrid.Clear()
			_cfg.Fields.StockLocationMovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.None

		End If

	End Sub


#Region "State"


	''' <summary>
	''' Sets the stock location grid and two of its columns to read-only or hidden according to the
	''' screen state.
	''' </summary>
	Public Sub RefreshState_StocktakeStockLocationGrid()
		Try
			With _cfg.Fields
				Dim screenState = GetState()

				' The grid's state is reset first, so a stricter permission from an earlier state
				' does not stay in force after the state changes.
				.StocktakeStockLocationGrid.ControlPermissions.ResetState()
				With New Fields.StocktakeStockLocationGrid_Columns
					.DeleteButton.ControlPermissions.ResetState()
					.StockLocationID.ControlPermissions.ResetState()

					' Paired Ifs that assign the same value act as an OR. A cancelled stocktake
					' and a completed one both end up Read. If neither flag is set, the reset
					' permission stays.
					If screenState.IsCancelled Then
						_cfg.Fields.StocktakeStockLocationGrid.ControlPermissions.StatePermissionType = PermissionType.Read

					End If
					If screenState.IsComplete Then
						_cfg.Fields.StocktakeStockLocationGrid.ControlPermissions.StatePermissionType = PermissionType.Read

					End If

					If screenState.IsCancelled Then
						.StockLocationID.ControlPermissions.StatePermissionType = PermissionType.Read

					End If
					If screenState.IsComplete Then
						.StockLocationID.ControlPermissions.StatePermissionType = PermissionType.Read

					End If

					If screenState.IsCancelled Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsComplete Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None

					End If

					' New state values take effect only when ApplyPermissionType runs. Only the
					' two columns are applied here.
					.DeleteButton.ControlPermissions.ApplyPermissionType()
					.StockLocationID.ControlPermissions.ApplyPermissionType()
				End With

			End With
		Catch sde As ScreenDataException
			' A ScreenDataException passes its parameter text and user-facing message to the
			' abort, so the user sees the specific error. Any other exception is logged through
			' the general overload.
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			' The critical-error path runs whenever the abort flag is set on _cfg, including when
			' an earlier step set it rather than this method.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Permission refresh for the stock cage grid. Besides cancelled and complete, the asset audit
	''' state also makes the grid and StockLocationName read-only and hides DeleteButton.
	''' </summary>
	Public Sub RefreshState_StocktakeStockLocation_StockCageGrid()
		Try
			With _cfg.Fields
				Dim screenState = GetState()

				.StocktakeStockLocation_StockCageGrid.ControlPermissions.ResetState()
				with New Fields.StocktakeStockLocation_StockCageGrid_Columns
					
					.DeleteButton.ControlPermissions.ResetState()
					' Dropdown menu items are addressed by index, so these numbers must match the
					' order of the items in the grid's dropdown definition.
					.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ResetState()
					.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ResetState()
					.StockLocationName.ControlPermissions.ResetState()
					.LocationName.ControlPermissions.ResetState()
					.ParentStockLocationFullName.ControlPermissions.ResetState()
					.TempStockCageStockLocationName.ControlPermissions.ResetState()
					.FoundInAssetAuditCount.ControlPermissions.ResetState()

					' Any of the asset audit, cancelled or complete states puts the whole grid
					' into Read.
					If screenState.IsAssetAudit Then
						_cfg.Fields.StocktakeStockLocation_StockCageGrid.ControlPermissions.StatePermissionType = PermissionType.Read
					
					End If
					If screenState.IsCancelled Then
						_cfg.Fields.StocktakeStockLocation_StockCageGrid.ControlPermissions.StatePermissionType = PermissionType.Read
					
					End If
					If screenState.IsComplete Then
						_cfg.Fields.StocktakeStockLocation_StockCageGrid.ControlPermissions.StatePermissionType = PermissionType.Read
				
					End If

					If screenState.IsAssetAudit Then
						.StockLocationName.ControlPermissions.StatePermissionType = PermissionType.Read

					End If
					If screenState.IsCancelled Then
						.StockLocationName.ControlPermissions.StatePermissionType = PermissionType.Read

					End If
					If screenState.IsComplete Then
						.StockLocationName.ControlPermissions.StatePermissionType = PermissionType.Read

					End If

					' LocationName, ParentStockLocationFullName and FoundInAssetAuditCount are
					' visible only in the asset audit state. Every other state sets them to None.
					If screenState.IsNotAssetAudit Then
						.LocationName.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsNotAssetAudit Then
						.ParentStockLocationFullName.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsNotAssetAudit Then
						.FoundInAssetAuditCount.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					' TempStockCageStockLocationName and dropdown items 1 and 2 appear only in the
					' IsStockCageAssetWithoutResort state.
					If screenState.IsNotStockCageAssetWithoutResort Then
						.TempStockCageStockLocationName.ControlPermissions.StatePermissionType = PermissionType.None

					End If

					If screenState.IsAssetAudit Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsCancelled Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsComplete Then
						.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsNotStockCageAssetWithoutResort Then
						.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsNotStockCageAssetWithoutResort Then
						.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.None

					End If

					' Each column that was reset is applied again, so that no column is left with
					' only its reset state.
					.DeleteButton.ControlPermissions.ApplyPermissionType()
					.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ApplyPermissionType()
					.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ApplyPermissionType()
					.StockLocationName.ControlPermissions.ApplyPermissionType()
					.LocationName.ControlPermissions.ApplyPermissionType()
					.ParentStockLocationFullName.ControlPermissions.ApplyPermissionType()
					.TempStockCageStockLocationName.ControlPermissions.ApplyPermissionType()
					.FoundInAssetAuditCount.ControlPermissions.ApplyPermissionType()

				End With

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub
	''' <summary>
	''' Toggles asset grid columns and menu items between two states. When
	''' IsStockCageAssetWithoutResort is true, TempStockLocationFullName and item 4 stay and the
	''' resort column and item 3 are hidden. When it is false, the reverse applies.
	''' </summary>
	Public Sub RefreshState_StocktakeAssetGrid()
		Try
			With _cfg.Fields
				Dim screenState = GetState()

				.StocktakeAssetGrid.ControlPermissions.ResetState()
				With New Fields.StocktakeAssetGrid_Columns


					.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.ResetState()
					.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.ResetState()
					.ReSortStockLayerStockLocationFullName.ControlPermissions.ResetState()
					.TempStockLocationFullName.ControlPermissions.ResetState()
					.DispatchOrderNo.ControlPermissions.ResetState()

					' DispatchOrderNo appears only in the state reported by
					' IsNotDispatchPalletAssetWithReSort being false.
					If screenState.IsNotDispatchPalletAssetWithReSort Then
						.DispatchOrderNo.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsNotStockCageAssetWithoutResort Then
						.TempStockLocationFullName.ControlPermissions.StatePermissionType = PermissionType.None

					End If
					' This pairs with the check above, so exactly one of TempStockLocationFullName
					' and ReSortStockLayerStockLocationFullName is set to None.
					If screenState.IsStockCageAssetWithoutResort Then
						.ReSortStockLayerStockLocationFullName.ControlPermissions.StatePermissionType = PermissionType.None

					End If

					If screenState.IsStockCageAssetWithoutResort Then
						.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.StatePermissionType = PermissionType.None

					End If
					If screenState.IsNotStockCageAssetWithoutResort Then
						.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.StatePermissionType = PermissionType.None

					End If

					' Nothing on the grid itself is applied here, only the named columns and menu
					' items.
					.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.ApplyPermissionType()
					.GridDropdownButton.DropDownButtonMenuItems(4).ControlPermissions.ApplyPermissionType()
					.ReSortStockLayerStockLocationFullName.ControlPermissions.ApplyPermissionType()
					.TempStockLocationFullName.ControlPermissions.ApplyPermissionType()
					.DispatchOrderNo.ControlPermissions.ApplyPermissionType()

				End With

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region


	''' <summary>
	''' When a row changes, its COLUMN_ISVALID flag is updated from the row-level validator and
	''' control permissions are refreshed. A Nothing row skips validation, but the refresh still
	''' runs.
	''' </summary>
	Public Sub StocktakeStockLocationGrid_GridChanged(sender As Object, row As GridRow)
		' Set the IsValid Flag
		If row IsNot Nothing Then
			row.Value(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISVALID) = StocktakeStockLocationGrid_RowIsValid(row)
		End If

		' The grid name tells the permission refresh which grid triggered the change.
		StocktakeStockLocation_RefreshControlPermissions(UserInteractionType.GridDataChange, _cfg.Fields.StocktakeStockLocationGrid.Name)
	End Sub
	Public Sub StocktakeStockLocation_StockCageGrid_GridChanged(sender As Object, row As GridRow)
		If row IsNot Nothing Then
			row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISVALID) = StocktakeStockLocation_StockCageGrid_RowIsValid(row)
		End If

		StocktakeStockLocation_StockCage_RefreshControlPermissions(UserInteractionType.GridDataChange, _cfg.Fields.StocktakeStockLocation_StockCageGrid.Name)
	End Sub
	Public Sub StocktakeStockLocation_DispatchPalletGrid_GridChanged(sender As Object, row As GridRow)
		If row IsNot Nothing Then
			row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISVALID) = StocktakeStockLocation_DispatchPalletGrid_RowIsValid(row)
		End If

		StocktakeStockLocation_DispatchPallet_RefreshControlPermissions(UserInteractionType.GridDataChange, _cfg.Fields.StocktakeStockLocation_DispatchPalletGrid.Name)
	End Sub


	''' <summary>
	''' When a cell editor opens, links an unsaved row to this stocktake and loads the stock
	''' location choices for it.
	''' </summary>
	Public Sub StocktakeStockLocationGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
		With _cfg.Fields

			' A row that has no StocktakeStockLocationID and no StocktakeID has not been saved
			' yet, so it takes the screen's StocktakeID. Rows that already have a value keep it.
			If row.Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID) Is Nothing _
			AndAlso row.Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeID) Is Nothing Then
				row.Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeID) = .StocktakeID

			End If


			' The lookup is fetched only for unsaved rows, so the choices always follow the
			' location currently selected in LocationIDComboBox.
			If column.ColumnName = Fields.StocktakeStockLocationGrid_Columns.StockLocationID.ColumnName _
			AndAlso row.Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID) Is Nothing Then
				Dim lookupStockCage = APSV.DataLayer.StockLocation_StockLocationList.Get(True, .LocationIDComboBox.SelectedValue, Nothing, True, Nothing, Nothing)
				If Not lookupStockCage.Success Then
					' A failed lookup is thrown as a ScreenDataException. This method does not
					' catch it, so the exception goes to whoever raised the editor event.
					Throw New ScreenDataException(lookupStockCage, False, False)

				End If

				' The combo is rebound on every editor open, so a change to the location combo is
				' reflected the next time the editor opens.
				.StocktakeStockLocationGrid.RebindCombo(lookupStockCage.Data)

			End If

		End With
	End Sub
	''' <summary>
	''' Stamps StocktakeID onto new stock cage rows. It follows the same rule as the stock location
	''' grid but loads no lookup.
	''' </summary>
	Public Sub StocktakeStockLocation_StockCageGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
		With _cfg.Fields

			If row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeStockLocationID) Is Nothing _
			AndAlso row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeID) Is Nothing Then
				row.Value(Fields.StocktakeStockLocation_StockCageGrid_Columns.StocktakeID) = .StocktakeID

			End If

		End With
	End Sub
	''' <summary>
	''' Does the same StocktakeID stamping for new dispatch pallet rows.
	''' </summary>
	Public Sub StocktakeStockLocation_DispatchPalletGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
		With _cfg.Fields

			If row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeStockLocationID) Is Nothing _
			AndAlso row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeID) Is Nothing Then
				row.Value(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StocktakeID) = .StocktakeID

			End If

		End With
	End Sub
	''' <summary>
	''' Handles the asset audit grid's buttons by their uppercase button names. A name not listed
	''' here is ignored.
	''' </summary>
	Public Sub StocktakeAssetAuditGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case "STOCKTAKEASSETAUDITGRID_EDITASSETBUTTON"
					If row.Value(Fields.StocktakeAssetAuditGrid_Columns.StocktakeAssetAuditID) IsNot Nothing Then
						App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.StocktakeAssetAuditGrid_Columns.AssetID)}, False)

					End If

				Case "STOCKTAKEASSETAUDITGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
					If row.Value(Fields.StocktakeAssetAuditGrid_Columns.StocktakeAssetAuditID) IsNot Nothing Then
						App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = row.Value(Fields.StocktakeAssetAuditGrid_Columns.ExpectedStockLocationID)}, False)

					End If

				Case "STOCKTAKEASSETAUDITGRID_EDITSTOCKLOCATION_STOCKCAGERESORTBUTTON"
					If row.Value(Fields.StocktakeAssetAuditGrid_Columns.StocktakeAssetAuditID) IsNot Nothing Then
						App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), New Screens.StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = row.Value(Fields.StocktakeAssetAuditGrid_Columns.ReSortStockLocationID)}, False)

					End If

				' This case has no check for a saved audit row. The row's FileRefID is passed
				' straight to ViewItem.
				Case "STOCKTAKEASSETAUDITGRID_VIEWPHOTOBUTTON"
					MainFormHelpers.ViewItem(row.Value(Fields.StocktakeAssetAuditGrid_Columns.FileRefID))

			End Select

		End With
	End Sub
	''' <summary>
	''' Handles the buttons on the stock location grid: view stocktake items and delete.
	''' </summary>
	Public Sub StocktakeStockLocationGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
		With _cfg.Fields
			Select Case buttonName
				' Opens another instance of this same details screen on its item tab, filtered to
				' the clicked stock location. This works only for saved rows.
				Case "STOCKTAKESTOCKLOCATIONGRID_VIEWSTOCKTAKEITEMSBUTTON"
					If row.Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID) IsNot Nothing Then
						App.MainForm.OpenScreen(GetType(Screens.Stocktake.Details.Configuration), New Screens.Stocktake.Details.SpawnParameters With {.IsStocktakeItemTab = True,
																									 .StocktakeID = _cfg.Fields.StocktakeID,
																									 .StocktakeItem_StocktakeStockLocationID = row.Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID)}, False)
					End If


				Case "STOCKTAKESTOCKLOCATIONGRID_DELETEBUTTON"
					' A row that was not added in this session and has no ID is refused with a
					' message and left unchanged.
					If (Not .StocktakeStockLocationGrid.CurrentRow(False).IsAdded AndAlso .StocktakeStockLocationGrid.CurrentRow(False).Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID) Is Nothing) Then
						MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
						Exit Sub

					End If

					' Rows without a database ID (Nothing or DBNull) are removed from the grid
					' straight away. Saved rows are only marked, so their deletion is applied when
					' the grid is saved.
					If .StocktakeStockLocationGrid.CurrentRow(False).Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID) Is Nothing _
					OrElse .StocktakeStockLocationGrid.CurrentRow(False).Value(Fields.StocktakeStockLocationGrid_Columns.StocktakeStockLocationID) Is DBNull.Value Then
						.StocktakeStockLocationGrid.DeleteCurrentRow()
					Else
						' The IsDeleted flag is toggled, not just set. Clicking delete on the same
						' saved row a second time restores it.
						.StocktakeStockLocationGrid.CurrentRow(False).Value(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISDELETED) = Not .StocktakeStockLocationGrid.CurrentRow(False).Value(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISDELETED)

					End If
					' Repainting shows the deleted-row styling. IsDirty causes the next save or
					' refresh to treat the grid as changed. Calling GridChanged then revalidates
					' whatever row is now current and refreshes control permissions.
					.StocktakeStockLocationGrid.RepaintCurrentRow()
					.StocktakeStockLocationGrid.IsDirty = True
					StocktakeStockLocationGrid_GridChanged(.StocktakeStockLocationGrid, .StocktakeStockLocationGrid.CurrentRow(False))


			End Select

		End With

	End Sub

End Class

End Namespace
