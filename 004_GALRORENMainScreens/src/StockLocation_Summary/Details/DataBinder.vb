' Loads data for a stock-location screen: the main filter panel, one tab's filter dropdowns, and
' three grids (summary, item, item report). It reads everything through APSV.DataLayer and keeps
' the results in shared cache holders. Each grid refresh takes the current filter selections, adds
' client-side state columns, and merges back any pending error rows the grid still holds before
' rebinding. The filters must be populated before a grid refresh, because the grids read the
' selected filter values as query arguments. Most failures set the abort flag on the shared
' Configuration, which makes the main form report a critical screen error.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Base
Imports Telerik.WinControls.UI

Namespace StockLocation_Summary.Details

	''' <summary>
	''' Holds no data of its own; every method works through the Fields and flags reached from _cfg.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' Shared screen configuration that gives access to the controls (Fields), the spawn
		''' parameters, the initialisation flags and the abort-and-close state.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Only ever set False here, in the constructor; the refresh methods track dirtiness on
		''' each grid instead.
		''' </summary>
		Public Property IsDirty As Boolean

		Public Sub New(ByVal configuration As Configuration)
			IsDirty = False
			_cfg = configuration
		End Sub

		''' <summary>
		''' Fetches the summary rows for the selected location and the two asset checkboxes, adds
		''' state columns, overlays any retained error rows by StockLocationID, then rebinds the
		''' grid and reapplies its permissions.
		''' </summary>
		Public Sub Refresh_StockLocation_SummaryGrid()
			Try
				Dim f As Fields = _cfg.Fields

				' Get the latest data
				StockLocation_SummaryGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_Summary.Get(f.LocationIDFilterComboBox.SelectedValue, f.HasAssetFilterCheckBox.IsChecked.Value, f.HasNoAssetFilterCheckBox.IsChecked.Value)
				' A failed read is turned into a ScreenDataException, so the first Catch below
				' handles it the same way as any data-layer failure.
				If Not StockLocation_SummaryGrid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(StockLocation_SummaryGrid_DATA.CacheItem, False)
				Else
					' This is only set on a successful read; it takes effect when
					' ApplyPermissionType runs after the rebind.
					f.StockLocation_SummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess
				End If

				' Add the grid states
				Dim state_dt As DataTable = StockLocation_SummaryGrid_DATA.CacheItem.Data
				' The DefaultValues make every fetched row, and any row made later by NewRow,
				' start as valid, not deleted, unchanged, without an error flag and with empty
				' error text.
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_SummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_SummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_SummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_SummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' ErrorData is non-null only when the grid still holds error rows; they share
				' state_dt's column order, because each one is copied in whole through ItemArray.
				If f.StockLocation_SummaryGrid.ErrorData IsNot Nothing Then

					' Record an error so it can be displayed
					Dim error_row_errors As New List(Of String)
					For Each error_row As DataRow In f.StockLocation_SummaryGrid.ErrorData.Rows

						' An error row with no StockLocationID is a row that was never saved, so
						' it has nothing to match against.
						Dim error_row_id As Integer? = error_row.Field(Of Integer?)(Fields.StockLocation_SummaryGrid_Columns.StockLocationID.ColumnName)
						If error_row_id IsNot Nothing Then
							' The comparison between nullable values yields Nothing when either
							' side is null, and Where treats that as no match, so fetched rows
							' with a null id never match.
							Dim matches As IEnumerable(Of DataRow) = state_dt.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.StockLocation_SummaryGrid_Columns.StockLocationID.ColumnName) = error_row_id).Select(Function(row) row)
							' An unmatched id means the row has left the fresh data, so it is only
							' reported; a matched id overwrites the first fresh row with every
							' value of the error row, state columns included.
							If Not matches.Any Then
								' If no row matches were found, add the error to the error collection
								Dim row_error_text As String = error_row.Field(Of String)(Fields.StockLocation_SummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' The error text must contain '*'; only the part from the first
								' '*' onward is kept. For example, id 42 with text "Save failed
								' *Name required" gives the column name, ": 42", a line break,
								' "*Name required" and another line break.
								error_row_errors.Add($"{Fields.StockLocation_SummaryGrid_Columns.StockLocationID.ColumnName}: {error_row_id}{vbCrLf}{row_error_text.Substring(row_error_text.IndexOf("*"c)) & vbCrLf}")
							Else
								' If a row match was found, modify the error flag and message
								state_dt.Rows(state_dt.Rows.IndexOf(matches.ElementAt(0))).ItemArray = error_row.ItemArray
							End If
						Else
							' If this is a new row (without an Id) add this to the grid
							Dim ndr As DataRow = state_dt.NewRow
							' Copies every value, state columns included, so the unsaved row keeps
							' its error flag and text.
							ndr.ItemArray = error_row.ItemArray
							' Unsaved rows go to the front of the table, ahead of the fetched
							' rows.
							state_dt.Rows.InsertAt(ndr, 0)
						End If
					Next
					' Shown once, after the loop, listing every unmatched row, separated by line
					' breaks.
					If error_row_errors.Count > 0 Then
						MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
															vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, error_row_errors.ToArray), False)
					End If
					' Compares the total number of error rows with the unmatched ones. For
					' example, 3 error rows with 1 unmatched gives 3 > 1, so at least one error
					' row reached the grid and the button column gets NoAccess; 2 of 2 unmatched
					' gives ReadOnly.
					If f.StockLocation_SummaryGrid.ErrorData.Rows.Count > error_row_errors.Count Then
						Fields.StockLocation_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
					Else
						Fields.StockLocation_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					End If
					' The grid is marked dirty whenever error data existed, even if none of it
					' could be placed.
					f.StockLocation_SummaryGrid.IsDirty = True
				Else
					' This column permission is set on the shared Fields column definition, so
					' every path reassigns it and no value carries over from a previous refresh.
					Fields.StockLocation_SummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					f.StockLocation_SummaryGrid.IsDirty = False
				End If

				' Clearing ErrorData here stops the next refresh from merging the same errors
				' again.
				f.StockLocation_SummaryGrid.ErrorData = Nothing
				f.StockLocation_SummaryGrid.RefreshGrid(state_dt, Nothing)
				' Must follow RefreshGrid, so the FullAccess runtime permission and the
				' error-button column permission are applied to the newly bound grid.
				f.StockLocation_SummaryGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' Passes the exception's parameter text and user-facing message on to the abort
				' handling, so the error report can show them.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs on success and failure alike, but only raises the critical error when the
				' shared abort flag is set, including a flag set earlier.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Follows the same fetch, state-column, error-merge and rebind steps as the summary grid,
		''' keyed on ItemStockLocationID. It also applies the item tab's stock-location and
		''' stock-location-type filters as well as the main filters.
		''' </summary>
		Public Sub Refresh_StockLocation_ItemGrid()
			Try
				Dim f As Fields = _cfg.Fields

				' Get the latest data
				StockLocation_ItemGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_ItemList.Get(
					f.HasAssetFilterCheckBox.IsChecked.Value,
					f.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue,
					f.StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue,
					f.HasNoAssetFilterCheckBox.IsChecked.Value,
					f.LocationIDFilterComboBox.SelectedValue)
				' Failure is handled as in the summary grid: it throws, goes to SetAbortAndClose,
				' and the Finally reports it.
				If Not StockLocation_ItemGrid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(StockLocation_ItemGrid_DATA.CacheItem, False)
				Else
					f.StockLocation_ItemGrid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess
				End If

				' Add the grid states
				Dim state_dt As DataTable = StockLocation_ItemGrid_DATA.CacheItem.Data
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If f.StockLocation_ItemGrid.ErrorData IsNot Nothing Then

					' Record an error so it can be displayed
					Dim error_row_errors As New List(Of String)
					For Each error_row As DataRow In f.StockLocation_ItemGrid.ErrorData.Rows

						' Rows without an ItemStockLocationID are treated as unsaved and inserted
						' at the front of the table.
						Dim error_row_id As Integer? = error_row.Field(Of Integer?)(Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID.ColumnName)
						If error_row_id IsNot Nothing Then
							Dim matches As IEnumerable(Of DataRow) = state_dt.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID.ColumnName) = error_row_id).Select(Function(row) row)
							If Not matches.Any Then
								' If no row matches were found, add the error to the error collection
								Dim row_error_text As String = error_row.Field(Of String)(Fields.StockLocation_ItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Here too, the error text must contain '*'; the report keeps the
								' text from the first '*' onward.
								error_row_errors.Add($"{Fields.StockLocation_ItemGrid_Columns.ItemStockLocationID.ColumnName}: {error_row_id}{vbCrLf}{row_error_text.Substring(row_error_text.IndexOf("*"c)) & vbCrLf}")
							Else
								' If a row match was found, modify the error flag and message
								state_dt.Rows(state_dt.Rows.IndexOf(matches.ElementAt(0))).ItemArray = error_row.ItemArray
							End If
						Else
							' If this is a new row (without an Id) add this to the grid
							Dim ndr As DataRow = state_dt.NewRow
							ndr.ItemArray = error_row.ItemArray
							state_dt.Rows.InsertAt(ndr, 0)
						End If
					Next
					If error_row_errors.Count > 0 Then
						MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
															vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, error_row_errors.ToArray), False)
					End If

					' Same test as the summary grid: NoAccess for the error-button column only
					' when at least one error row matched or was inserted.
					If f.StockLocation_ItemGrid.ErrorData.Rows.Count > error_row_errors.Count Then
						Fields.StockLocation_ItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
					Else
						Fields.StockLocation_ItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					End If
					f.StockLocation_ItemGrid.IsDirty = True
				Else
					Fields.StockLocation_ItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					f.StockLocation_ItemGrid.IsDirty = False
				End If

				f.StockLocation_ItemGrid.ErrorData = Nothing
				' ErrorData is already cleared at this point, so a later refresh binds fresh data
				' only.
				f.StockLocation_ItemGrid.RefreshGrid(state_dt, Nothing)
				f.StockLocation_ItemGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Same pipeline for the report grid, keyed on ItemStockLocationID. Its query passes
		''' Nothing for the last two arguments, so only the main filters constrain it.
		''' </summary>
		Public Sub Refresh_StockLocation_ItemReportGrid()
			Try
				Dim f As Fields = _cfg.Fields

				' Get the latest data
				StockLocation_ItemReportGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_ItemReportList.Get(
					f.HasAssetFilterCheckBox.IsChecked.Value,
					f.HasNoAssetFilterCheckBox.IsChecked.Value,
					f.LocationIDFilterComboBox.SelectedValue,
					Nothing,
					Nothing)
				' A failed report read is handled through the same abort path as the other grids.
				If Not StockLocation_ItemReportGrid_DATA.CacheItem.Success Then
					Throw New ScreenDataException(StockLocation_ItemReportGrid_DATA.CacheItem, False)
				Else
					f.StockLocation_ItemReportGrid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess
				End If

				' Add the grid states
				Dim state_dt As DataTable = StockLocation_ItemReportGrid_DATA.CacheItem.Data
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemReportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				state_dt.Columns.Add(New DataColumn(Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If f.StockLocation_ItemReportGrid.ErrorData IsNot Nothing Then

					' Record an error so it can be displayed
					Dim error_row_errors As New List(Of String)
					For Each error_row As DataRow In f.StockLocation_ItemReportGrid.ErrorData.Rows

						Dim error_row_id As Integer? = error_row.Field(Of Integer?)(Fields.StockLocation_ItemReportGrid_Columns.ItemStockLocationID.ColumnName)
						If error_row_id IsNot Nothing Then
							' Matching uses the first fresh row with an equal ItemStockLocationID;
							' any later rows with the same id are left as fetched.
							Dim matches As IEnumerable(Of DataRow) = state_dt.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.StockLocation_ItemReportGrid_Columns.ItemStockLocationID.ColumnName) = error_row_id).Select(Function(row) row)
							If Not matches.Any Then
								' If no row matches were found, add the error to the error collection
								Dim row_error_text As String = error_row.Field(Of String)(Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
								error_row_errors.Add($"{Fields.StockLocation_ItemReportGrid_Columns.ItemStockLocationID.ColumnName}: {error_row_id}{vbCrLf}{row_error_text.Substring(row_error_text.IndexOf("*"c)) & vbCrLf}")
							Else
								' If a row match was found, modify the error flag and message
								state_dt.Rows(state_dt.Rows.IndexOf(matches.ElementAt(0))).ItemArray = error_row.ItemArray
							End If
						Else
							' If this is a new row (without an Id) add this to the grid
							Dim ndr As DataRow = state_dt.NewRow
							ndr.ItemArray = error_row.ItemArray
							state_dt.Rows.InsertAt(ndr, 0)
						End If
					Next
					If error_row_errors.Count > 0 Then
						MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
															vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, error_row_errors.ToArray), False)
					End If
					' With no unmatched rows, for example 2 error rows and 0 unmatched, the column
					' gets NoAccess; when every error row is unmatched, it gets ReadOnly.
					If f.StockLocation_ItemReportGrid.ErrorData.Rows.Count > error_row_errors.Count Then
						Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
					Else
						Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					End If
					f.StockLocation_ItemReportGrid.IsDirty = True
				Else
					Fields.StockLocation_ItemReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
					f.StockLocation_ItemReportGrid.IsDirty = False
				End If

				' ErrorData is cleared before the rebind, so the merged rows now live only in the
				' bound table.
				f.StockLocation_ItemReportGrid.ErrorData = Nothing
				f.StockLocation_ItemReportGrid.RefreshGrid(state_dt, Nothing)
				f.StockLocation_ItemReportGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Same Finally as the other grids: it reports only when the abort flag is set.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' A failed location read at the Throw below goes to the caller rather than to
		''' SetAbortAndClose.
		''' </summary>
		Public Sub RefreshMainFilters()
			' Combobox and checkbox changes are made with events suppressed, so setting defaults
			' and spawn values does not trigger handlers that refresh grids midway.
			Dim f As Fields = _cfg.Fields

			' Suppress any combobox change events
			WFSV.IsSuppressEvents = True

			' Set control defaults if not initialised
			If Not _cfg.IsInitialised Then
				' Before the first initialisation, the filters are cleared before any values are
				' applied.
				f.LocationIDFilterComboBox.SelectedValue = Nothing
				f.HasAssetFilterCheckBox.IsChecked = False
				f.HasNoAssetFilterCheckBox.IsChecked = False
			End If

			' Read the control data
			Try
				' Passing Nothing loads the location list used for the combobox.
				FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
				If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
					Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False)
				End If
			Catch
				' Unsuppress any combobox change events
				WFSV.IsSuppressEvents = False
				' Events are unsuppressed before rethrowing, so a failed read does not leave
				' combobox events suppressed.
				Throw
			End Try

			' Populate the LocationID combobox
			f.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
			' On first initialisation, a spawn call's LocationID takes priority; otherwise the
			' last remembered value is used. Either way, the result is stored for next time. For
			' example, with no spawn call and a remembered value of 5, the combobox shows 5 and 5
			' stays stored; a spawn LocationID of 7 selects 7 and stores 7.
			If Not _cfg.IsInitialised Then
				' Set combobox default value
				If _cfg.SpawnParameters.HasSpawnCallValue Then _
					f.LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
				' Set combobox fall back on last value
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then _
					f.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
				' Store the cobmobox value for next time
				FilterAutoPopulateHelper.LocationID = f.LocationIDFilterComboBox.SelectedValue
			End If

			' Set control defaults if not initialised
			If Not _cfg.IsInitialised AndAlso
				 Not _cfg.SpawnParameters.HasSpawnCallValue Then f.HasAssetFilterCheckBox.IsChecked = False
			' A spawn call copies HasAsset into the checkbox; without one, the checkbox stays
			' False as set above. Both branches apply only before initialisation.
			If Not _cfg.IsInitialised AndAlso
				_cfg.SpawnParameters.HasSpawnCallValue Then f.HasAssetFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasAsset

			' Set control defaults if not initialised
			If Not _cfg.IsInitialised AndAlso
				 Not _cfg.SpawnParameters.HasSpawnCallValue Then f.HasNoAssetFilterCheckBox.IsChecked = False
			' HasNoAsset follows the same spawn-or-False rule as HasAsset.
			If Not _cfg.IsInitialised AndAlso
				_cfg.SpawnParameters.HasSpawnCallValue Then f.HasNoAssetFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasNoAsset

			' Unsuppress any combobox change events
			WFSV.IsSuppressEvents = False

			' Set the filter button permission level
			If _cfg.DataBinder.Filters_IsValid Then
				' Evaluated after events are unsuppressed. The Filter button is fully enabled only
				' when Filters_IsValid passes, and read-only otherwise.
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
			Else
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If

			f = Nothing
		End Sub

		''' <summary>
		''' Loads the stock-location-type list, then, before the tab is initialised, applies spawn
		''' values for the type and for the tab's location. The stock-location combobox depends on
		''' that location: it is filled and enabled when a location is set, and cleared and set to
		''' NoAccess when none is.
		''' </summary>
		Public Sub RefreshTabFilters_StockLocation_ItemTab()
			Try
				Dim f As Fields = _cfg.Fields

				' Read the dropdown data
				TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationTypeID_CACHEITEM = APSV.DataLayer.StockLocationType_SimpleList.Get
				' A failed type-list read aborts before events are suppressed, so the flag is not
				' left set.
				If Not TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationTypeID_CACHEITEM.Success Then
					Throw New ScreenDataException(TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationTypeID_CACHEITEM, False)
				End If

				' Suppress any combobox change events
				WFSV.IsSuppressEvents = True

				' Populate the StockLocationTypeID combobox
				f.StockLocation_Item_StockLocationTypeIDFilterComboBox.Initialize(TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationTypeID_CACHEITEM.Data, StockLocationType_SimpleList.Fields.STOCKLOCATIONTYPEID, StockLocationType_SimpleList.Fields.STOCKLOCATIONTYPENAME)

				' Unsuppress any combobox change events
				WFSV.IsSuppressEvents = False

				' Populate the StockLocationTypeID combobox
				If _cfg.SpawnParameters.StockLocation_Item_StockLocationTypeID IsNot Nothing AndAlso
					Not _cfg.StockLocation_ItemTab_IsInitialised Then _
					f.StockLocation_Item_StockLocationTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockLocation_Item_StockLocationTypeID

				' Populate the Control with lookup data if passed in by the Spawn Parameters
				If _cfg.SpawnParameters.StockLocation_Item_LocationID IsNot Nothing AndAlso
					Not _cfg.StockLocation_ItemTab_IsInitialised Then _
					f.StockLocation_Item_LocationIDFilter = _cfg.SpawnParameters.StockLocation_Item_LocationID

				' Populate the StockLocationStockLocationID combobox
				If f.StockLocation_Item_LocationIDFilter IsNot Nothing Then

					' Read the dropdown data
					TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, f.StockLocation_Item_LocationIDFilter, Nothing, False, Nothing, Nothing)
					' The dependent list is read using the tab's location filter, with the other
					' arguments fixed as False or Nothing.
					If Not TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM.Success Then
						Throw New ScreenDataException(TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM, False)
					End If

					' Suppress any combobox change events
					WFSV.IsSuppressEvents = True

					' This combobox is populated only while a tab location is set.
					f.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.Initialize(TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)

					' Unsuppress any combobox change events
					WFSV.IsSuppressEvents = False

					' The dependency permission is what makes this combobox available; it is set
					' only after the list is loaded.
					f.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
				Else
					' Without a tab location, any stale selection is cleared and the combobox is
					' set to NoAccess.
					f.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
					f.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
				End If

				' The spawn stock-location value is applied after the list is populated, and only
				' when a location exists and the tab is not yet initialised.
				If f.StockLocation_Item_LocationIDFilter IsNot Nothing Then
					If _cfg.SpawnParameters.StockLocation_Item_StockLocationStockLocationID IsNot Nothing AndAlso
						Not _cfg.StockLocation_ItemTab_IsInitialised Then _
					f.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockLocation_Item_StockLocationStockLocationID
				End If

				f = Nothing
			Catch ex As ScreenDataException
				' Tab-filter failures are reported through the same abort path as the grids.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Function Filters_IsValid() As Boolean
			' A selected location is required. Because a non-null location already makes
			' Filters_IsSelected return True, the result depends only on this combobox.
			If _cfg.Fields.LocationIDFilterComboBox.SelectedValue Is Nothing Then Return False
			If Not Filters_IsSelected() Then Return False
			Return True
		End Function

		''' <summary>
		''' True when the location is chosen or either asset checkbox is ticked. For example, no
		''' location but HasAsset ticked gives True.
		''' </summary>
		Public Function Filters_IsSelected() As Boolean
			Dim f As Fields = _cfg.Fields
			If f.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.HasAssetFilterCheckBox.IsChecked Then Return True
			If f.HasNoAssetFilterCheckBox.IsChecked Then Return True
			Return False
		End Function

		''' <summary>
		''' Returns True for every state of the tab filters.
		''' </summary>
		Public Function StockLocation_ItemTabFilters_IsValid() As Boolean
			Dim f As Fields = _cfg.Fields
			Return True
		End Function

	End Class

End Namespace
