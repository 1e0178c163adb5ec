' Loads one stock cage stock location into a details screen, shows its related grids, and saves
' its editable fields. RefreshControls comes first: it resets the fields on first load, calls
' LoadScreenData to cache the location row in SCREENDATA, then copies that row into the fields and
' controls. The four Refresh_ grid methods each fetch a list for the current StockLocationID and
' add bookkeeping columns. They merge back any error rows the grid still holds from a failed save,
' then set the grid's permissions. RefreshTabFilters_AssetTab fills the Asset tab's layer filter
' combo from the StockCageStockLocationID that RefreshControls loaded. Main_PreSave validates and
' Main_Save persists, and all of these share state through _cfg.Fields.
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports RalnoRo
Imports GALROREN.Common
Imports GALROREN.Common.Integration
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports System.ComponentModel
Imports RalnoRo.DDContext

Namespace StockLocation_StockCage.Details
''' <summary>
''' Holds no data of its own apart from the dirty flag; every value is read from or written to the
''' Fields, SpawnParameters and abort state of the configuration passed in.
''' </summary>
Public Class DataBinder

	''' <summary>
	''' Screen configuration shared with the rest of the screen; every method reads and writes its
	''' Fields.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Set to False after a full control refresh and after a successful save; this class never sets
	''' it to True.
	''' </summary>
	Public Property IsDirty As Boolean = False


	''' <summary>
	''' Main constuctor.
	''' </summary>
	''' <param name="configuration"></param>
	Sub New(ByVal configuration As Configuration)
		_cfg = configuration
		IsDirty = False
	End Sub

	''' <summary>
	''' Load form non-control DATA from database.
	''' </summary>
	Private Sub LoadScreenData()
		' Does nothing but clear the cache when there is no ID, so a new-record screen gets
		' Nothing in SCREENDATA.CacheItem.
		With _cfg.Fields
			If .StockLocationID.HasValue Then
				' Fetches the stock cage row for this location; later reads in RefreshControls
				' take single values from this result.
				Dim ci = DataLayer.StockLocation_StockCage.Get(.StockLocationID)
				' A failed query aborts the screen load by throwing; RefreshControls does not
				' catch it, so it reaches the caller.
				If Not ci.Success Then Throw New ScreenDataException(ci, False, False)
				' The details screen needs exactly one row; zero or several rows both throw, with
				' a different flag than a failed query.
				If Not ci.IsSingleRow Then Throw New ScreenDataException(ci, True, False)
				' The stock cage's own stock location ID must not be null, because
				' RefreshTabFilters_AssetTab uses it to filter the layer combo.
				If Not ci.Data.Rows(0).Field(Of Integer?)(Silos.StockLocation_StockCage.Fields.STOCKCAGESTOCKLOCATIONID).HasValue Then
					Throw New ScreenDataException(String.Format("{0} filtering results for 'Asset_StockLayerStockLocationIDFilterComboBox': 'StockCageStockLocationID' is NULL", "An error occurred while"), False, True, Nothing, ci.ParameterText)
				End If
				' Cached only after every check passes, so SCREENDATA never holds a result that
				' failed validation.
				SCREENDATA.CacheItem = ci
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End With
	End Sub

	''' <summary>
	''' Refresh the screen controls to reflect the current data state.
	''' </summary>
	Public Sub RefreshControls()
		With _cfg.Fields
			' Raised before any field or control is assigned and lowered again on both exit paths
			' below, so handlers that check this flag ignore the programmatic changes.
			WFSV.IsSuppressEvents = True

			' Only the first refresh resets every field and control. Later refreshes keep the
			' current StockLocationID, which Main_Save may have replaced with the saved record's
			' ID.
			If Not _cfg.IsInitialised Then
				.IsClosed = False
				.IsComplete = False
				.IsEmpty = False
				.IsGasRegulator = False
				.IsNotClosed = False
				.LocationID = Nothing
				.PrevIsActive = False
				.StockCageAssetStatusTrafficLightID = Nothing
				.StockCageStockLocationID = Nothing
				.StockLocationID = Nothing
				.TrafficLightID = Nothing
				.AddedTextTextBox.Value = Nothing
				.AssetCountTextBox.Value = Nothing
				.ClosedTextTextBox.Value = Nothing
				.CompletedTextTextBox.Value = Nothing
				.ConsignmentClientNameTextBox.Value = Nothing
				.HandlingUnitStockLocationNameTextBox.Value = Nothing
				.IsActiveCheckBox.IsChecked = False
				.IsInternalCheckBox.IsChecked = False
				.IsStockCageForeignAssetCheckBox.IsChecked = False
				.IsStockCageRepatriationCheckBox.IsChecked = False
				.LayerCountTextBox.Value = Nothing
				.LocationNameTextBox.Value = Nothing
				.StockCageAssetModelNameTextBox.Value = Nothing
				.StockCageAssetStatusNameTextBox.Value = Nothing
				.StockCageAssetTypeNameTextBox.Value = Nothing
				.StockCageFailureCategoryNameTextBox.Value = Nothing
				.StockCageModelGroupNameTextBox.Value = Nothing
				.StockCageOwnerClientNameTextBox.Value = Nothing
				.StockCageReturnReasonNameTextBox.Value = Nothing
				.StockCageServiceContractNameTextBox.Value = Nothing
				.StockLocationNameTextBox.Value = Nothing
				.StockLocationStatusNameTextBox.Value = Nothing
				.StockLocationStockLocationNameTextBox.Value = Nothing

				' The ID to show comes from the spawn parameters only on first load; a Nothing
				' here means a new, unsaved location.
				.StockLocationID = _cfg.SpawnParameters.StockLocationID
			End If

			' Must run after StockLocationID is set above, since it decides from that ID whether
			' to query or clear the cache.
			LoadScreenData()

			' Leaves early with events re-enabled so an aborted screen is not left with
			' suppression switched on.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			If .StockLocationID IsNot Nothing Then
				' Each assignment below is guarded by the ID, because SCREENDATA.CacheItem is
				' Nothing when there is no ID. In that case fields keep their reset values on
				' first load, or their current values on later refreshes.
				.IsClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISCLOSED, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISCOMPLETE, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.IsEmpty = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISEMPTY, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISGASREGULATOR, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.IsNotClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISNOTCLOSED, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_StockCage.Fields.LOCATIONID, True)
			End If
			If .StockLocationID IsNot Nothing Then
				' Reads the same ISACTIVE column as IsActiveCheckBox further down, keeping the
				' loaded value apart from the checkbox the user can change.
				.PrevIsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISACTIVE, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageAssetStatusTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_StockCage.Fields.STOCKCAGEASSETSTATUSTRAFFICLIGHTID, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_StockCage.Fields.STOCKCAGESTOCKLOCATIONID, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_StockCage.Fields.TRAFFICLIGHTID, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.ADDEDTEXT, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.AssetCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_StockCage.Fields.ASSETCOUNT, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.ClosedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.CLOSEDTEXT, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.CompletedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.COMPLETEDTEXT, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.CONSIGNMENTCLIENTNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.HandlingUnitStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.HANDLINGUNITSTOCKLOCATIONNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				' The active flag is one of the two values Main_Save sends back, along with the
				' layer count.
				.IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISACTIVE, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.IsInternalCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISINTERNAL, True)
			End If
			' On a first load with no ID, this and the two checkbox lines like it leave the box
			' unchecked. The reset block has already done the same.
			If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.IsInternalCheckBox.IsChecked = False
			End If
			If .StockLocationID IsNot Nothing Then
				.IsStockCageForeignAssetCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISSTOCKCAGEFOREIGNASSET, True)
			End If
			If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.IsStockCageForeignAssetCheckBox.IsChecked = False
			End If
			If .StockLocationID IsNot Nothing Then
				.IsStockCageRepatriationCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_StockCage.Fields.ISSTOCKCAGEREPATRIATION, True)
			End If
			If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.IsStockCageRepatriationCheckBox.IsChecked = False
			End If
			If .StockLocationID IsNot Nothing Then
				.LayerCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_StockCage.Fields.LAYERCOUNT, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.LOCATIONNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageAssetModelNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEASSETMODELNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageAssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEASSETSTATUSNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageAssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEASSETTYPENAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageFailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEFAILURECATEGORYNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageModelGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEMODELGROUPNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGEOWNERCLIENTNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGERETURNREASONNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockCageServiceContractNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKCAGESERVICECONTRACTNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKLOCATIONNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockLocationStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTATUSNAME, True)
			End If
			If .StockLocationID IsNot Nothing Then
				.StockLocationStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_StockCage.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, True)
			End If

			' Events come back on only after every control holds its final value.
			WFSV.IsSuppressEvents = False

			' A fresh load from the database means nothing on the screen has been edited yet.
			IsDirty = False

		End With
	End Sub

	''' <summary>
	''' Set control values that need to occur after refresh.
	''' </summary>
	Public Sub SetControlInitialValues()
	End Sub

	''' <summary>
	''' Refresh data for table.
	''' <para>StockLocation_StockLayerGrid</para>
	''' </summary>
	Public Sub Refresh_StockLocation_StockLayerGrid()

		' Each of the four grid refresh methods follows the same pattern; only the data call and
		' the key column used to match error rows differ.
		With _cfg.Fields
			Try

				' Without a saved location there is nothing to list, so the grid is hidden
				' (NotAvailable) instead of being loaded.
				If .StockLocationID IsNot Nothing Then
					' The first argument is passed as False here and in
					' RefreshTabFilters_AssetTab; the location ID restricts the list to this stock
					' cage.
					StockLocation_StockLayerGrid_DATA.CacheItem = DataLayer.StockLocation_StockLayerList.Get(False, .StockLocationID)
					' A failed fetch is turned into a ScreenDataException, which the catch below
					' converts into an abort of the screen.
					If Not StockLocation_StockLayerGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(StockLocation_StockLayerGrid_DATA.CacheItem)

					.StockLocation_StockLayerGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.FullUpdate

					' The cached DataTable is changed in place, so the columns added next also
					' appear in the cached copy.
					Dim tableData As DataTable = StockLocation_StockLayerGrid_DATA.CacheItem.Data
					' Adds per-row bookkeeping columns with defaults, so every fetched row starts
					' valid, not deleted, unchanged and error-free. ErrorData rows must share this
					' same column layout for the ItemArray copies below to fit.
					tableData.Columns.Add(New DataColumn(Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					tableData.Columns.Add(New DataColumn(Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.StockLocation_StockLayerGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					' ErrorData holds rows kept back from a failed save. They are merged over the
					' fresh data so the user's edits and error markers are still visible.
					If .StockLocation_StockLayerGrid.ErrorData IsNot Nothing Then
						Dim rowErrors As New List(Of String)
						For Each row As DataRow In .StockLocation_StockLayerGrid.ErrorData.Rows
							' Rows are matched by StockLocationID; a null key marks a row that was
							' never saved.
							Dim errorRowValue = row.Field(Of Integer?)(Fields.StockLocation_StockLayerGrid_Columns.StockLocationID.ColumnName)
							If errorRowValue IsNot Nothing Then
								' Finds the freshly fetched row with the same key; only the first
								' match is used below.
								Dim filteredData = tableData.Rows().Cast(Of DataRow)().Where(Function(row1) row1.Field(Of Integer?)(Fields.StockLocation_StockLayerGrid_Columns.StockLocationID.ColumnName) = errorRowValue).Select(Function(row1) row1)
								' If the row is no longer in the database, it cannot be shown and
								' is reported to the user instead.
								If Not filteredData.Any() Then
									Dim errorText = row.Field(Of String)(Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Keeps only the part of the error text from its first '*'
									' onward. For example, "Row 2 * Name required" becomes "* Name
									' required".
									rowErrors.Add($"{Fields.StockLocation_StockLayerGrid_Columns.StockLocationID.ColumnName}: {errorRowValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}")
								Else
									' Overwrites the fetched row's values with the saved error
									' row, restoring the user's unsaved values and error columns.
									tableData.Rows(tableData.Rows.IndexOf(filteredData(0))).ItemArray = row.ItemArray
								End If
							Else
								' An unsaved row has no database counterpart, so it is added back
								' as a new row at the top of the grid.
								Dim newRow = tableData.NewRow()
								newRow.ItemArray = row.ItemArray
								tableData.Rows.InsertAt(newRow, 0)
							End If
						Next
						' One message box lists every error row that could not be placed, instead
						' of one box per row.
						If rowErrors.Count > 0 Then
							MessageBoxHelper.ShowOK(
								$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
								$"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}")
						End If

						' only enable the error button if there are visible rows with errors.
						If .StockLocation_StockLayerGrid.ErrorData.Rows.Count > rowErrors.Count Then
							' Shows the error button when at least one error row was placed. For
							' example, 3 error rows with 1 unplaced gives 3 > 1, so the button is
							' ReadOnly; 2 error rows with 2 unplaced hides it.
							Screens.StockLocation_StockCage.Details.Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
						Else
							Screens.StockLocation_StockCage.Details.Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable
						End If

						' Restored edits have not been saved yet, so the grid is marked dirty.
						.StockLocation_StockLayerGrid.IsDirty = True

					Else
						' With no error rows there is nothing for the error button to show, and
						' the fetched data matches the database.
						Screens.StockLocation_StockCage.Details.Fields.StockLocation_StockLayerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

						.StockLocation_StockLayerGrid.IsDirty = False

					End If
					' Cleared after merging so a later refresh does not apply the same errors
					' again.
					.StockLocation_StockLayerGrid.ErrorData = Nothing
					.StockLocation_StockLayerGrid.RefreshGrid(tableData)

					' The grid's permission becomes FullUpdate only when a location exists; the
					' Else branch hides it.
					.StockLocation_StockLayerGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.FullUpdate

				Else
					.StockLocation_StockLayerGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

				End If
				' Applies whichever design permission was chosen above; the runtime permission has
				' already been set to FullUpdate in the ID branch.
				.StockLocation_StockLayerGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' Both catch branches record the exception as an abort, and the Finally below
				' reports it.
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				' Also catches an abort state set before this call, since it checks the flag, not
				' whether this method threw.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
		End With

	End Sub

	''' <summary>
	''' Refresh data for table.
	''' <para>Asset_StockCageGrid</para>
	''' </summary>
	Public Sub Refresh_Asset_StockCageGrid()

		With _cfg.Fields
			Try

				If .StockLocationID IsNot Nothing Then
					' The rows depend on the layer chosen in the Asset tab filter combo as well as
					' the location, so RefreshTabFilters_AssetTab should have filled that combo
					' first.
					Asset_StockCageGrid_DATA.CacheItem = DataLayer.Asset_StockCageList.Get(.Asset_StockLayerStockLocationIDFilterComboBox.SelectedValue, .StockLocationID)
					If Not Asset_StockCageGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Asset_StockCageGrid_DATA.CacheItem)

					.Asset_StockCageGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.FullUpdate

					Dim tableData As DataTable = Asset_StockCageGrid_DATA.CacheItem.Data
					tableData.Columns.Add(New DataColumn(Fields.Asset_StockCageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					tableData.Columns.Add(New DataColumn(Fields.Asset_StockCageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.Asset_StockCageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.Asset_StockCageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.Asset_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					If .Asset_StockCageGrid.ErrorData IsNot Nothing Then
						Dim rowErrors As New List(Of String)
						For Each row As DataRow In .Asset_StockCageGrid.ErrorData.Rows
							' Asset grid error rows are matched by AssetID; otherwise the merge
							' works the same way as in the layer grid.
							Dim errorRowValue = row.Field(Of Integer?)(Fields.Asset_StockCageGrid_Columns.AssetID.ColumnName)
							If errorRowValue IsNot Nothing Then
								Dim filteredData = tableData.Rows().Cast(Of DataRow)().Where(Function(row1) row1.Field(Of Integer?)(Fields.Asset_StockCageGrid_Columns.AssetID.ColumnName) = errorRowValue).Select(Function(row1) row1)
								If Not filteredData.Any() Then
									Dim errorText = row.Field(Of String)(Fields.Asset_StockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									rowErrors.Add($"{Fields.Asset_StockCageGrid_Columns.AssetID.ColumnName}: {errorRowValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}")
								Else
									tableData.Rows(tableData.Rows.IndexOf(filteredData(0))).ItemArray = row.ItemArray
								End If
							Else
								Dim newRow = tableData.NewRow()
								newRow.ItemArray = row.ItemArray
								tableData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowErrors.Count > 0 Then
							MessageBoxHelper.ShowOK(
								$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
								$"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}")
						End If

						' only enable the error button if there are visible rows with errors.
						If .Asset_StockCageGrid.ErrorData.Rows.Count > rowErrors.Count Then
							Fields.Asset_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
						Else
							Fields.Asset_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable
						End If

						.Asset_StockCageGrid.IsDirty = True
					Else
						Fields.Asset_StockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

						.Asset_StockCageGrid.IsDirty = False
					End If
					.Asset_StockCageGrid.ErrorData = Nothing
					.Asset_StockCageGrid.RefreshGrid(tableData)

					.Asset_StockCageGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.FullUpdate

				Else
					.Asset_StockCageGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

				End If
				.Asset_StockCageGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
		End With

	End Sub

	''' <summary>
	''' Refresh data for table.
	''' <para>Movement_StockCageAssetGrid</para>
	''' </summary>
	Public Sub Refresh_Movement_StockCageAssetGrid()

		With _cfg.Fields
			Try

				If .StockLocationID IsNot Nothing Then
					' Movement rows are fetched by location ID alone; no filter value is involved.
					Movement_StockCageAssetGrid_DATA.CacheItem = DataLayer.Movement_StockCageAssetList.Get(.StockLocationID)
					If Not Movement_StockCageAssetGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Movement_StockCageAssetGrid_DATA.CacheItem)

					.Movement_StockCageAssetGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.FullUpdate

					Dim tableData As DataTable = Movement_StockCageAssetGrid_DATA.CacheItem.Data
					tableData.Columns.Add(New DataColumn(Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					tableData.Columns.Add(New DataColumn(Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.Movement_StockCageAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					If .Movement_StockCageAssetGrid.ErrorData IsNot Nothing Then
						Dim rowErrors As New List(Of String)
						For Each row As DataRow In .Movement_StockCageAssetGrid.ErrorData.Rows
							' Error rows in this grid are matched by MovementID.
							Dim errorRowValue = row.Field(Of Integer?)(Fields.Movement_StockCageAssetGrid_Columns.MovementID.ColumnName)
							If errorRowValue IsNot Nothing Then
								Dim filteredData = tableData.Rows().Cast(Of DataRow)().Where(Function(row1) row1.Field(Of Integer?)(Fields.Movement_StockCageAssetGrid_Columns.MovementID.ColumnName) = errorRowValue).Select(Function(row1) row1)
								If Not filteredData.Any() Then
									Dim errorText = row.Field(Of String)(Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									rowErrors.Add($"{Fields.Movement_StockCageAssetGrid_Columns.MovementID.ColumnName}: {errorRowValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}")
								Else
									tableData.Rows(tableData.Rows.IndexOf(filteredData(0))).ItemArray = row.ItemArray
								End If
							Else
								Dim newRow = tableData.NewRow()
								newRow.ItemArray = row.ItemArray
								tableData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowErrors.Count > 0 Then
							MessageBoxHelper.ShowOK(
								$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
								$"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}")
						End If

						' only enable the error button if there are visible rows with errors.
						If .Movement_StockCageAssetGrid.ErrorData.Rows.Count > rowErrors.Count Then
							Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
						Else
							Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable
						End If

						.Movement_StockCageAssetGrid.IsDirty = True
					Else
						Fields.Movement_StockCageAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

						.Movement_StockCageAssetGrid.IsDirty = False
					End If
					.Movement_StockCageAssetGrid.ErrorData = Nothing
					.Movement_StockCageAssetGrid.RefreshGrid(tableData)

					.Movement_StockCageAssetGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.FullUpdate

				Else
					.Movement_StockCageAssetGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

				End If
				.Movement_StockCageAssetGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
		End With

	End Sub

	''' <summary>
	''' Refresh data for table.
	''' <para>StockLocationMovementGrid</para>
	''' </summary>
	Public Sub Refresh_StockLocationMovementGrid()

		With _cfg.Fields
			Try

				If .StockLocationID IsNot Nothing Then
					' Fetches this location's movements from the item stock location list.
					StockLocationMovementGrid_DATA.CacheItem = DataLayer.StockLocationMovement_ItemStockLocationList.Get(.StockLocationID)
					If Not StockLocationMovementGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(StockLocationMovementGrid_DATA.CacheItem)

					.StockLocationMovementGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.FullUpdate

					Dim tableData As DataTable = StockLocationMovementGrid_DATA.CacheItem.Data
					tableData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					tableData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					tableData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

					If .StockLocationMovementGrid.ErrorData IsNot Nothing Then
						Dim rowErrors As New List(Of String)
						For Each row As DataRow In .StockLocationMovementGrid.ErrorData.Rows
							' Matched by MovementID, like the stock cage asset movement grid.
							Dim errorRowValue = row.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName)
							If errorRowValue IsNot Nothing Then
								Dim filteredData = tableData.Rows().Cast(Of DataRow)().Where(Function(row1) row1.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName) = errorRowValue).Select(Function(row1) row1)
								If Not filteredData.Any() Then
									Dim errorText = row.Field(Of String)(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
									rowErrors.Add($"{Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName}: {errorRowValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}")
								Else
									tableData.Rows(tableData.Rows.IndexOf(filteredData(0))).ItemArray = row.ItemArray
								End If
							Else
								Dim newRow = tableData.NewRow()
								newRow.ItemArray = row.ItemArray
								tableData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If rowErrors.Count > 0 Then
							MessageBoxHelper.ShowOK(
								$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
								$"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}")
						End If

						' only enable the error button if there are visible rows with errors.
						If .StockLocationMovementGrid.ErrorData.Rows.Count > rowErrors.Count Then
							Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
						Else
							Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable
						End If

						.StockLocationMovementGrid.IsDirty = True
					Else
						Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

						.StockLocationMovementGrid.IsDirty = False
					End If
					.StockLocationMovementGrid.ErrorData = Nothing
					.StockLocationMovementGrid.RefreshGrid(tableData)

					.StockLocationMovementGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.FullUpdate

				Else
					.StockLocationMovementGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NotAvailable

				End If
				.StockLocationMovementGrid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try
		End With

	End Sub

	''' <summary>
	''' Refresh the 'Asset' tab filter controls to reflect the current data state.
	''' </summary>
	Public Sub RefreshTabFilters_AssetTab()
		Try
			With _cfg.Fields
				' Filters by StockCageStockLocationID, which only RefreshControls sets, so this
				' must run after RefreshControls. LoadScreenData has already checked that the
				' value is not null.
				TAB_ASSET_FILTER_DATA.StockLayerStockLocationID_CACHEITEM = DataLayer.StockLocation_StockLayerSimpleList.Get(False, .StockCageStockLocationID)
				If Not TAB_ASSET_FILTER_DATA.StockLayerStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_ASSET_FILTER_DATA.StockLayerStockLocationID_CACHEITEM)

				' Filling the combo runs with events suppressed, so rebuilding its items does not
				' act as a user selection.
				WFSV.IsSuppressEvents = True

				.Asset_StockLayerStockLocationIDFilterComboBox.Initialize(TAB_ASSET_FILTER_DATA.StockLayerStockLocationID_CACHEITEM.Data, Silos.StockLocation_StockLayerSimpleList.Fields.STOCKLOCATIONID, Silos.StockLocation_StockLayerSimpleList.Fields.STOCKLOCATIONNAME)

				WFSV.IsSuppressEvents = False

				' The spawn parameter's layer is preselected only until AssetTab_IsInitialised is
				' set. Later refreshes keep the user's own choice.
				If _cfg.SpawnParameters.Asset_StockLayerStockLocationID IsNot Nothing AndAlso Not _cfg.AssetTab_IsInitialised Then
					' Assigned after suppression is lifted, so selection handlers run for this
					' preset value.
					.Asset_StockLayerStockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Asset_StockLayerStockLocationID
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Check is any Asset tab filters are selected
	''' </summary>
	''' <returns></returns>
	Public Function AssetTabFilters_IsValid() As Boolean
		With _cfg.Fields
			' Accepts every filter state, so a missing selection never blocks the Asset tab.
			Return True

		End With
	End Function

	''' <summary>
	''' Get Screen SubTitle (Pinned information).
	''' </summary>
	Public Function GetScreenSubTitle() As String
		With _cfg.Fields
			' The pinned subtitle is the location name loaded by RefreshControls; it is Nothing
			' for a new location.
			Return .StockLocationNameTextBox.Value
		End With
	End Function

	''' <summary>
	''' Before Save Main functionality.
	''' </summary>
	Public Function Main_PreSave() As Boolean
		With _cfg.Fields
			Dim strValidation As New List(Of String)
			' Only the layer count is checked, and an empty value passes. For example, with
			' MinValue 1, a value of 0 adds one message, while Nothing adds none.
			If .LayerCountTextBox.Value IsNot Nothing AndAlso (.LayerCountTextBox.Value < .LayerCountTextBox.MinValue) Then strValidation.Add($"* No of Layers is less than the minimum value ({ .LayerCountTextBox.MinValue })")
			If strValidation.Count > 0 Then
				' All validation messages are joined into one box, one per line.
				MessageBoxHelper.ShowOK(String.Join(vbCrLf, strValidation), False)
			End If
			' The save should go ahead only when no validation message was added.
			Return (strValidation.Count = 0)
		End With

	End Function

	''' <summary>
	''' Save Main data for Stock Location StockCage.
	''' </summary>
	Public Function Main_Save() As Boolean
		With _cfg.Fields
			' Sends back only the active flag, the layer count and the current location ID; every
			' other field on the screen is display-only here.
			Dim result = DataLayer.StockLocation_StockCage.Save(.IsActiveCheckBox.IsChecked, .LayerCountTextBox.Value, .StockLocationID)
			If result.Success Then
				' The returned ID replaces the current one, so later refreshes load the saved
				' record.
				.StockLocationID = result.ReturnValue
				IsDirty = False
			Else
				' Only failures that are not validation failures are logged; every failure is
				' still shown to the user.
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If
			' Set after both success and failure, so a stale row-version state from an earlier
			' save never remains.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function

End Class
End Namespace
