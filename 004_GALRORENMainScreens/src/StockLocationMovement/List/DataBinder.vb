' Drives a stock location movement list screen by loading the filter panel's lookup lists,
' checking the filter values and filling the grid from the current filters. Every method reads and
' writes the screen's controls through _cfg.Fields, and stores fetched results in the GRID_DATA
' and FILTER_PANEL_DATA cache holders. RefreshMainFilters clears the filters on first use and
' reloads every dropdown. It then enables the filter button through Filters_IsValid, which in turn
' calls Filters_IsSelected. Refresh_Grid sends the current filter values to the data layer and
' merges any rows held in f.Grid.ErrorData into the result before handing it to the grid.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Structures = GALROREN.Common.Structures

Namespace StockLocationMovement.List

	''' <summary>
	''' Holds no data of its own besides the configuration; all screen state lives in the controls
	''' and the shared cache holders.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' Supplies the Fields controls, the initialisation and spawn state, and the
		''' abort-and-close handling used by every method here.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Only stores the configuration; nothing is loaded until RefreshMainFilters or
		''' Refresh_Grid is called.
		''' </summary>
		Public Sub New(configuration As Configuration)

			_cfg = configuration

		End Sub

		''' <summary>
		''' Arguments are passed by position, so their order must match the data layer call exactly;
		''' filters left empty are passed as Nothing, not skipped.
		''' </summary>
		Public Sub Refresh_Grid()
			Dim f = _cfg.Fields

			Try
				GRID_DATA.CacheItem _
					= APSV.DataLayer.StockLocationMovement_List.Get(f.FromHandlingUnitStockLocationNameFilterTextBox.Value _
					, f.ToHandlingUnitStockLocationNameFilterTextBox.Value _
					, f.ItemStockLocationNameFilterTextBox.Value _
					, f.PickListRefFilterTextBox.Value _
					, f.StocktakeRefFilterTextBox.Value _
					, f.AddedFromDateFilterDatePicker.Value _
					, f.AddedToDateFilterDatePicker.Value _
					, f.AddedByUIDFilterComboBox.SelectedValue _
					, f.ConsignmentClientIDFilterComboBox.SelectedValue _
					, f.DispatchOrderNoFilterTextBox.Value _
					, f.FromLocationIDFilterComboBox.SelectedValue _
					, f.FromStockLocationStockLocationIDFilterComboBox.SelectedValue _
					, f.IsInternalFilterCheckBox.IsChecked.Value _
					, f.ItemStockLocationTypeIDFilterComboBox.SelectedValue _
					, f.MovementTypeIDFilterComboBox.SelectedValue _
					, f.StockCageOwnerClientIDFilterComboBox.SelectedValue _
					, f.ToLocationIDFilterComboBox.SelectedValue _
					, f.ToStockLocationStockLocationIDFilterComboBox.SelectedValue _
					)
				' Wrapping the failed result in a ScreenDataException routes it to the first Catch
				' below, which passes its message, parameter text and user message on.
				If Not GRID_DATA.CacheItem.Success Then Throw CType(New Structures.ScreenDataException(GRID_DATA.CacheItem), Exception)

				' Only the permission type is recorded here; it takes effect when
				' ApplyPermissionType runs after the grid has been refreshed.
				f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Required

				Dim gridData As DataTable = GRID_DATA.CacheItem.Data

				' These five status columns are added to the fetched table, not returned by the
				' data layer. Their defaults mark each fetched row as valid, not deleted,
				' unchanged and error-free with empty error text.
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' Rows kept in ErrorData are merged into the fresh table. Because ItemArray copies
				' by column position, ErrorData must have the same columns in the same order,
				' including the five status columns above.
				If f.Grid.ErrorData IsNot Nothing Then
					Dim notFoundErrorRows As New List(Of String)

					For Each row As DataRow In f.Grid.ErrorData.Rows
						' A row with no MovementID has not been stored yet and goes to the new-row
						' branch; rows with an ID are matched against the fetched rows.
						Dim rowID = row.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName)
						If rowID IsNot Nothing Then
							' Only the first match is used if several fetched rows share the same
							' MovementID.
							Dim rows = gridData.Rows.Cast(Of DataRow)().Where(Function(r) r.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName) = rowID)
							If Not rows.Any() Then
								' Row has been filtered out. 
								Dim errText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Each entry reads as "MovementID: 42", a line break, then the
								' error text from its first "*" onward. For example, "Save failed
								' *Qty invalid" becomes "*Qty invalid".
								notFoundErrorRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.MovementID.ColumnName, rowID, vbNewLine, errText.Substring(errText.IndexOf("*"c)) & vbNewLine))
							Else
								'replace existing row (the one on the normal grid) with the newly returned row
								Dim existingRow = rows(0)
								Dim index = gridData.Rows.IndexOf(existingRow)  ' we need the index since existingRow is not sufficient to identify the row
								' Overwrites every column of the fetched row, so its status
								' columns now carry the error row's flags and text.
								gridData.Rows(index).ItemArray = row.ItemArray
							End If
						Else
							' New row
							Dim newRow = gridData.NewRow()
							newRow.ItemArray = row.ItemArray
							' Each new row goes to position 0, so several new rows end up in
							' reverse order of their order in ErrorData.
							gridData.Rows.InsertAt(newRow, 0)
						End If
					Next

					' The message is shown only when at least one error row had no matching
					' fetched row; rows that were merged or inserted are not listed.
					If notFoundErrorRows.Count > 0 Then
						MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, notFoundErrorRows.ToArray())), False)
					End If

					' The error button column stays available while any error row reached the
					' grid. For example, 3 error rows with 1 not found gives 3 > 1, so the column
					' is Optional; 2 rows with both not found gives 2 > 2, so it is Unavailable.
					If f.Grid.ErrorData.Rows.Count > notFoundErrorRows.Count Then
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unavailable
					End If

					' The grid now holds rows carrying errors from ErrorData, so it is flagged
					' dirty; a plain refresh with no error rows clears the flag.
					f.Grid.IsDirty = True
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unavailable
					f.Grid.IsDirty = False
				End If

				' Cleared before the refresh so that a later Refresh_Grid does not merge the same
				' error rows again.
				f.Grid.ErrorData = Nothing
				f.Grid.RefreshGrid(gridData)

				' Applies the grid permission set before the merge, together with the error button
				' column's permission set during the merge.
				f.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As Structures.ScreenDataException
				' A ScreenDataException passes its details on, while any other exception passes
				' only itself.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Reads the flag regardless of which branch ran, so the critical error is raised
				' whenever the configuration is marked for abort, even if it was set before this
				' call.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Unlike Refresh_Grid, this method has no Catch, so a failed load is thrown to the caller
		''' after the Finally block resets the suppress flag.
		''' </summary>
		Public Sub RefreshMainFilters()
			Dim f = _cfg.Fields

			' The flag is set before any control changes and reset in the Finally block, so an
			' exception from a lookup load still leaves it False.
			WFSV.IsSuppressEvents = True
			Try

			' Filters are cleared only on the first call, before the screen is initialised; later
			' calls keep the user's selections while the lists reload.
			If Not _cfg.IsInitialised Then
				f.MovementTypeIDFilterComboBox.SelectedValue = Nothing
				f.ItemStockLocationTypeIDFilterComboBox.SelectedValue = Nothing
				f.FromLocationIDFilterComboBox.SelectedValue = Nothing
				f.FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				f.FromHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
				f.ToLocationIDFilterComboBox.SelectedValue = Nothing
				f.ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				f.ToHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
				f.ItemStockLocationNameFilterTextBox.Value = Nothing
				f.PickListRefFilterTextBox.Value = Nothing
				f.StocktakeRefFilterTextBox.Value = Nothing
				f.DispatchOrderNoFilterTextBox.Value = Nothing
				f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				f.StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing
				f.IsInternalFilterCheckBox.IsChecked = False
				f.AddedByUIDFilterComboBox.SelectedValue = Nothing
				f.AddedFromDateFilterDatePicker.Value = Nothing
				f.AddedToDateFilterDatePicker.Value = Nothing
			End If

			' Each lookup follows the same steps: fetch the list, throw if it failed, then bind it
			' to its combo with an ID value column and a name display column.
			FILTER_PANEL_DATA.MovementTypeID_CACHEITEM _
				= APSV.DataLayer.MovementType_SimpleList.Get(False, True)
			If Not FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM, False, False), Exception)
			f.MovementTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Data, MovementType_SimpleList.Fields.MOVEMENTTYPEID, MovementType_SimpleList.Fields.MOVEMENTTYPENAME)

			FILTER_PANEL_DATA.ItemStockLocationTypeID_CACHEITEM _
				= APSV.DataLayer.StockLocationType_SimpleList.Get()
			If Not FILTER_PANEL_DATA.ItemStockLocationTypeID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.ItemStockLocationTypeID_CACHEITEM, False, False), Exception)
			f.ItemStockLocationTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ItemStockLocationTypeID_CACHEITEM.Data, StockLocationType_SimpleList.Fields.STOCKLOCATIONTYPEID, StockLocationType_SimpleList.Fields.STOCKLOCATIONTYPENAME)

			FILTER_PANEL_DATA.FromLocationID_CACHEITEM _
				= APSV.DataLayer.Location.Get(Nothing)
			If Not FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.FromLocationID_CACHEITEM, False, False), Exception)
			f.FromLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

			' The To list is fetched separately with the same argument as the From list and is
			' kept in its own cache item.
			FILTER_PANEL_DATA.ToLocationID_CACHEITEM _
				= APSV.DataLayer.Location.Get(Nothing)
			If Not FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.ToLocationID_CACHEITEM, False, False), Exception)
			f.ToLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

			FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM _
				= APSV.DataLayer.Client_SimpleList.Get(Nothing _
					, False _
					, False _
					, False _
					, False _
					, True _
					, False _
					, False _
					, False _
					, Nothing _
					)
			If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False), Exception)
			f.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

			FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM _
				= APSV.DataLayer.Client_OwnerList.Get(False _
					, True _
					, Nothing _
					, Nothing _
					)
			If Not FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM, False, False), Exception)
			f.StockCageOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockCageOwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)

			' Runs only on first load when no spawn call value was supplied.
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsInternalFilterCheckBox.IsChecked = False

			FILTER_PANEL_DATA.AddedByUID_CACHEITEM _
				= APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, True, False)
			If Not FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.AddedByUID_CACHEITEM, False, False), Exception)
			f.AddedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.USERINITIALS)

			' The From stock location list depends on the selected From location. With a location
			' selected, it is loaded for that location and its combo is marked Required by
			' dependency. Without one, the combo is cleared and marked Optional.
			If f.FromLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
				FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM _
					= APSV.DataLayer.StockLocation_StockLocationList.Get(False _
					, f.FromLocationIDFilterComboBox.SelectedValue _
					, Nothing _
					, False _
					, Nothing _
					, Nothing _
					)
				If Not FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM, False, False), Exception)
				f.FromStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
				f.FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
			Else
				f.FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				f.FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
			End If

			' Follows the same rule as the From pair, driven by the To location combo.
			If f.ToLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
				FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM _
					= APSV.DataLayer.StockLocation_StockLocationList.Get(False _
					, f.ToLocationIDFilterComboBox.SelectedValue _
					, Nothing _
					, False _
					, Nothing _
					, Nothing _
					)
				If Not FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM.Success Then Throw CType(New Structures.ScreenDataException(FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM, False, False), Exception)
				f.ToStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
				f.ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
			Else
				f.ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				f.ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
			End If

			Finally
				WFSV.IsSuppressEvents = False
			End Try

			' Checked only after events are restored. Valid filters make the filter button
			' Required; invalid filters make it Unavailable.
			If _cfg.DataBinder.Filters_IsValid Then
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
			Else
				f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Unavailable
			End If

		End Sub

		''' <summary>
		''' Range checks apply only to the dispatch order number and the two dates, each against its
		''' own control's MinValue and MaxValue; empty values skip their checks.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			Dim f = _cfg.Fields

			'If the validation fails - return a false without setting flags as the general form validation will do this

			If f.DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso f.DispatchOrderNoFilterTextBox.Value < f.DispatchOrderNoFilterTextBox.MinValue Then Return False
			If f.DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso f.DispatchOrderNoFilterTextBox.Value > f.DispatchOrderNoFilterTextBox.MaxValue Then Return False

			If f.AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedFromDateFilterDatePicker.Value < f.AddedFromDateFilterDatePicker.MinValue Then Return False
			If f.AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedFromDateFilterDatePicker.Value > f.AddedFromDateFilterDatePicker.MaxValue Then Return False
			If f.AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedToDateFilterDatePicker.Value < f.AddedToDateFilterDatePicker.MinValue Then Return False
			If f.AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedToDateFilterDatePicker.Value > f.AddedToDateFilterDatePicker.MaxValue Then Return False

			' Reached only when every range check passes. Filters_IsSelected is therefore called,
			' and the validation label updated, only in that case; otherwise the label keeps its
			' previous caption.
			If Not Filters_IsSelected() Then Return False

			Return True
		End Function

		''' <summary>
		''' Returns at the first non-empty filter, so the order of the checks does not change the
		''' result, only how many controls are read.
		''' </summary>
		Public Function Filters_IsSelected() As Boolean
			Dim f = _cfg.Fields

			' Cleared first so that a previous "select a filter" message disappears as soon as any
			' filter has a value.
			f.Filter_ValidationLabel.Caption = ""

			If f.MovementTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.ItemStockLocationTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.FromLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.FromStockLocationStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.FromHandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
			If f.ToLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.ToStockLocationStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.ToHandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
			If f.ItemStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
			If f.PickListRefFilterTextBox.Value IsNot Nothing Then Return True
			If f.StocktakeRefFilterTextBox.Value IsNot Nothing Then Return True
			If f.DispatchOrderNoFilterTextBox.Value IsNot Nothing Then Return True
			If f.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.StockCageOwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			' The comparison is true only for a checked box; an unchecked or unset box does not
			' count as a selected filter.
			If f.IsInternalFilterCheckBox.IsChecked = True Then Return True
			If f.AddedByUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
			If f.AddedFromDateFilterDatePicker.Value IsNot Nothing Then Return True
			If f.AddedToDateFilterDatePicker.Value IsNot Nothing Then Return True

			' Set only when every filter is empty; Filters_IsValid then returns False without
			' setting any further message.
			f.Filter_ValidationLabel.Caption = "Please select at least one filter"

			Return False

		End Function


	End Class

End Namespace
