Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common

Namespace StocktakeItem.Details
	''' <summary>
	''' Loads the stocktake and its item grid, fills the filter panel, and saves rows marked for
	''' deletion.
	''' </summary>
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

#Region " Dirty Bit Properties "

		Private _IsDirty As Boolean = False
		Public Property IsDirty As Boolean
			Get
				Return _IsDirty
			End Get
			Set(value As Boolean)
				_IsDirty = value

			End Set
		End Property

#End Region

		Sub New(configuration As Configuration)
			_cfg = configuration

			IsDirty = False
		End Sub

		Private Sub LoadScreenData()

			With _cfg.Fields

				'Load screen cache data here - Lookups, Initialize call, etc
				If .StocktakeID.HasValue Then

					Dim cacheItem = APSV.DataLayer.StockTake.[Get](.StocktakeID)

					If cacheItem.Success = False Then
						Throw New ScreenDataException(cacheItem)
					End If

					' The stocktake lookup must return exactly one row, because the title is read
					' from row 0.
					If cacheItem.IsSingleRow = False Then
						Throw New ScreenDataException(cacheItem, True)
					End If

					' A row without a key is treated as a load error, not as an empty stocktake.
					If _
						cacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEID).HasValue = False Then
						Throw New ScreenDataException(String.Format("{0} filtering results for 'StocktakeStockLocationIDFilterComboBox': 'StocktakeID' is NULL", "An error occurred while"), False, True, Nothing, cacheItem.ParameterText)
					End If

					SCREENDATA.CacheItem = cacheItem
				Else

					SCREENDATA.CacheItem = Nothing

				End If

			End With

		End Sub

		Public Sub RefreshControls()


			With _cfg.Fields

				WFSV.IsSuppressEvents = True

				' if we've stored values from the base form
				' else we retrieve from form from the API
				If _cfg.IsInitialised = False Then

					'Need to do hard assignment to initialise form values
					.StocktakeFullName = Nothing
					' StocktakeID is cleared first, so a missing spawn value leaves it null rather
					' than stale.
					.StocktakeID = New Nullable(Of Integer)

					'Set values from state object
					.StocktakeID = _cfg.SpawnParameters.StocktakeID

				End If

				LoadScreenData()

				' Events must be turned back on before this early return, or the screen stays
				' suppressed.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				If .StocktakeID.HasValue = True Then
					' This relies on LoadScreenData having set CacheItem, which it does whenever
					' StocktakeID has a value.
					.StocktakeFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEFULLNAME, True)
				End If

				WFSV.IsSuppressEvents = False
				' Values loaded here are not user edits, so the screen is marked clean.
				Me.IsDirty = False

			End With

		End Sub

		Public Sub SetControlInitialValues()

		End Sub

		Public Sub Refresh_StocktakeItemGrid()

			With _cfg.Fields

				Try

					' Without a stocktake the data layer is not called and the grid is disabled.
					If .StocktakeID.HasValue = True Then

						' Retrieve current grid data from API
						STOCKTAKEITEMGRID_DATA.CacheItem = APSV.DataLayer.STOCKTAKEITEM_FullList.[Get](.IsCurrentUserFilterCheckBox.IsChecked.Value, .IsRecentFilterCheckBox.IsChecked.Value, .StocktakeStockLocationIDFilterComboBox.SelectedValue, .ParentHandlingUnitStockLocationNameFilterTextBox.Value, Nothing, .StocktakeID, .IsAllNotPendingFilterCheckBox.IsChecked.Value, .IsAllPendingFilterCheckBox.IsChecked.Value)

						If STOCKTAKEITEMGRID_DATA.CacheItem.Success = False Then
							Throw New ScreenDataException(STOCKTAKEITEMGRID_DATA.CacheItem)
						End If

						.StocktakeItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.NoChange

						Dim dt = STOCKTAKEITEMGRID_DATA.CacheItem.Data

						' Add the error columns
						dt.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ISVALID.ColumnName,
													  GetType(Boolean)) With {.DefaultValue = True})
						dt.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED.ColumnName,
													  GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_HASCHANGED.ColumnName,
													  GetType(Boolean)) With {.DefaultValue = False})

						' Fetched rows start valid, not deleted, unchanged and free of errors.
						' Only re-applied error rows carry other values.
						dt.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName,
													  GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName,
													  GetType(String)) With {.DefaultValue = ""})

						' If there are any row errors then attempt to reapply them to the grid
						If .StocktakeItemGrid.ErrorData IsNot Nothing Then

							Dim rowErrors As New List(Of String)

							For Each errorRow As DataRow In .StocktakeItemGrid.ErrorData.Rows

								'Retrieve composite key value from the error data row
								Dim findCompositeKey00 = errorRow.Field(Of Integer?)(
																		Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID.ColumnName)

								' A null composite key marks a row that was never saved. Such rows
								' are re-added rather than matched.
								If findCompositeKey00.HasValue Then

									' this is an existing grid row since it has a composite key value
									Dim findRows =
										From row In dt.Rows.Cast(Of Object)() _
										Where CType(row, DataRow).Field(Of Integer?)(
												 Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID.ColumnName) =
												 findCompositeKey00

									If findRows.Any() = False Then

										' Row Error can not be applied to the grid
										Dim errorMsg As String = errorRow.Field(Of String)(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' Only the part of the stored error text from the first
										' '*' onward is listed, after the composite key.
										rowErrors.Add(String.Format("{0}: {1}{2}{3}",
																	Fields.StocktakeItemGrid_Columns.CompositeStocktakeItemID.ColumnName, findCompositeKey00, vbNewLine,
																	errorMsg.Substring(errorMsg.IndexOf("*"c))) & vbNewLine)

									Else

										' The row may have previously been updated so just re-set the row error
										' and then re-apply the latest version of the row data
										dt.Rows(dt.Rows.IndexOf(findRows(0))).ItemArray = errorRow.ItemArray

									End If

								Else

									' don't know enough about this row's error data
									' this could happen if an attempt is made to add a new grid
									' row but the data is no longer valid e.g. code changed to one
									' that does not match scanning criteria
									' add a new row and populate it with error data

									Dim newRow As DataRow = dt.NewRow
									newRow.ItemArray = errorRow.ItemArray
									' Rows with no composite key cannot be matched to loaded data,
									' so they go on top of the grid where the user sees them
									' first.
									dt.Rows.InsertAt(newRow, 0)

								End If

							Next errorRow

							' Errors whose row has gone are reported in one message, so they are
							' not lost when ErrorData is cleared.
							If rowErrors.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format(
									"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
									vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowErrors.ToArray())))
							End If

							' Show the error column on the grid if unapplied row errors exist
							If .StocktakeItemGrid.ErrorData.Rows.Count > rowErrors.Count Then
								Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoChange
							Else
								Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType =
									PermissionType.Disabled
							End If

							' map the newly created grid rows back to the grid
							.StocktakeItemGrid.IsDirty = True

						Else
							Fields.StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
							' With no errors to re-apply, the freshly loaded grid holds no pending
							' changes.
							.StocktakeItemGrid.IsDirty = False
						End If

						' Clear the row error data
						.StocktakeItemGrid.ErrorData = Nothing

						'Load data into the grid (clears the current grid row error collection)

						' In this case, we're overwritting the grid
						' Giving RefreshGrid a null ErrorData value will clear this grid inside of the call
						.StocktakeItemGrid.RefreshGrid(dt, Nothing)

						.StocktakeItemGrid.ControlPermissions.DesignPermissionType = PermissionType.NoChange

					Else
						.StocktakeItemGrid.ControlPermissions.DesignPermissionType = PermissionType.Disabled
					End If

					.StocktakeItemGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException

					_cfg.SetAbortAndClose(ex)

				Catch ex As Exception

					_cfg.SetAbortAndClose(ex)

				Finally

					' Both exception kinds only set the abort flag. The critical error screen is
					' shown once, here.
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)
					End If

				End Try

			End With

		End Sub

		Public Sub RefreshMainFilters()

			With _cfg.Fields

				WFSV.IsSuppressEvents = True

				If _cfg.IsInitialised = False Then

					.StocktakeStockLocationIDFilterComboBox.SelectedValue = New Nullable(Of Integer)
					.ParentHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
					.IsRecentFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					.IsCurrentUserFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					.IsAllPendingFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					.IsAllNotPendingFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)

				End If

				' Reload management cache items
				FILTER_PANEL_DATA.StocktakeStockLocationID_CACHEITEM = APSV.DataLayer.StocktakeStockLocation_SimpleList.
					Get(New Nullable(Of Integer), .StocktakeID, False, False, False)

				If FILTER_PANEL_DATA.StocktakeStockLocationID_CACHEITEM.Success = False Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.StocktakeStockLocationID_CACHEITEM)
				End If

				.StocktakeStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StocktakeStockLocationID_CACHEITEM.Data,
																   StocktakeStockLocation_SimpleList.Fields.StocktakeStockLocationID,
																   StocktakeStockLocation_SimpleList.Fields.StockLocationName)

#Region " Set bound control initial values from state "

				' Set the filter values to the state values if the form has never been initialised
				' otherwise the controls values are stored in the state object

				If _cfg.IsInitialised = False Then

					' A value passed in by the calling screen wins. Otherwise the last remembered
					' location is used.
					If _cfg.SpawnParameters.HasSpawnCallValue = True Then
						.StocktakeStockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StocktakeStockLocationID
					End If

					' fall back to the PA backup

					If _cfg.SpawnParameters.HasSpawnCallValue = False Then
						.StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
					End If

					' The chosen location is remembered, so a screen opened without a spawn value
					' can fall back to it.
					FilterAutoPopulateHelper.StocktakeStockLocationID = .StocktakeStockLocationIDFilterComboBox.SelectedValue

				End If

				If _cfg.IsInitialised = False Then

					If _cfg.SpawnParameters.HasSpawnCallValue = False Then
						.IsRecentFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					End If

					If _cfg.SpawnParameters.HasSpawnCallValue = True Then
						.IsRecentFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsRecent
					End If

				End If

				If _cfg.IsInitialised = False Then

					If _cfg.SpawnParameters.HasSpawnCallValue = False Then
						.IsCurrentUserFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					End If

					If _cfg.SpawnParameters.HasSpawnCallValue = True Then
						.IsCurrentUserFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsCurrentUser
					End If

				End If

				If _cfg.IsInitialised = False Then

					If _cfg.SpawnParameters.HasSpawnCallValue = False Then
						.IsAllPendingFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					End If
				End If

				If _cfg.IsInitialised = False Then

					If _cfg.SpawnParameters.HasSpawnCallValue = False Then
						.IsAllNotPendingFilterCheckBox.IsChecked = New Nullable(Of Boolean)(False)
					End If
				End If

#End Region

				WFSV.IsSuppressEvents = False

				' The filter button stays disabled until Filters_IsValid passes, meaning a
				' location is selected.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoChange
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

			End With

		End Sub

		Public Function Filters_IsValid() As Boolean

			' Stock location is the only required filter. The check boxes and name text are
			' optional.
			If _cfg.Fields.StocktakeStockLocationIDFilterComboBox.SelectedValue.HasValue = False Then
				Return False
			End If

			Return True

		End Function

		Public Function GetScreenSubTitle() As String

			Return _cfg.Fields.StocktakeFullName

		End Function

		Public Function StocktakeItemGrid_Save() As Boolean
			With _cfg.Fields

				' With nothing pending, no data-layer call is made and the result of the last save
				' is returned.
				If .StocktakeItemGrid.IsDirty = False Then
					Return .StocktakeItemGrid.IsSuccess
				End If

				' Counts are reset so they reflect this save only.
				.StocktakeItemGrid.ResetCounts()

				' A null deleted flag counts as not deleted.
				For Each deletedRow In (From delRow As DataRow In .StocktakeItemGrid.Data
										Where delRow.Field(Of Boolean?)(Fields.StocktakeItemGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
										Select delRow)

					Dim dr = APSV.DataLayer.StocktakeItem.Delete(deletedRow.Field(Of Integer?)(
																	  DAL.Silos.StocktakeItem_FullList.Fields.STOCKTAKEITEMID))
					If dr.Success = False Then
						' Validation failures are not logged, but every failure is shown on its
						' row.
						If dr.IsNotValidation Then
							MainForm.LogScreenProcResultError(dr)
						End If
						deletedRow.SetField(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, dr.UserErrorMessage())
						deletedRow.SetField(Fields.StocktakeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						If .StocktakeItemGrid.ErrorData Is Nothing Then
							' Clone copies only the column layout, so ErrorData starts empty and
							' gains only the rows whose delete failed.
							.StocktakeItemGrid.ErrorData = .StocktakeItemGrid.Data.Clone()
						End If
						' The failed row is copied with its error text and flag, so the next grid
						' refresh shows it again.
						.StocktakeItemGrid.ErrorData.ImportRow(deletedRow)

						.StocktakeItemGrid.ErrorCount += 1
					Else
						.StocktakeItemGrid.SuccessCount += 1
					End If
				Next

				Return .StocktakeItemGrid.IsSuccess

			End With
		End Function

	End Class

End Namespace
