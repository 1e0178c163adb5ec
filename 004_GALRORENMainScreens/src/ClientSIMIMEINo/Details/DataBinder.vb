Imports System.Linq
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientSIMIMEINo.Details
	
	Public Class DataBinder
	
		Private ReadOnly _cfg As ClientSIMIMEINo.Details.Configuration
		Public Property IsDirty As Boolean = False
	
		Public Sub New( _
				ByVal configuration As ClientSIMIMEINo.Details.Configuration)
		
			_cfg = configuration
		
		End Sub
	
		''' <summary>
		''' This method refreshes all the controls for the screen.
		''' </summary>
		''' <remarks></remarks>
		Public Sub RefreshControls()
		
			With _cfg.Fields
	
				' Don't trigger events when we set values and update 'dirty' flag.
				WFSV.IsSuppressEvents = True
	
				' If we are loading the screen for the first time, set initial values for all controls.
				If Not _cfg.IsInitialised Then
					' These defaults apply only before the screen is first initialised.
					.ClientID = Nothing
					.HasClientSIMIMEIImport = False
					.HasNoClientSIMIMEIImport = False
				End If

				' Allow events again.
				WFSV.IsSuppressEvents = False
	
				' Clear 'dirty' flag.
				IsDirty = False
	
			End With
	
		End Sub
	
		''' <summary>
		''' This method sets the initial values for controls who need initialisation and whose values are not set via Designer.
		''' For example, we can initialise the MinValue and MaxValue for the TextBox.
		''' These values are too long to add via Designer and, must be set to constants so cannot be used for Binding etc.
		''' </summary>
		''' <remarks></remarks>
		Public Sub SetControlInitialValues()
		
			With _cfg.Fields
	
			End With
	
		End Sub
	
		''' <summary>
		''' This method loads or refreshes the grid data.
		''' </summary>
		''' <remarks></remarks>
		Public Sub Refresh_Grid()
		
			With _cfg.Fields
	
				Try

					' Load data from database.
					Grid_DATA.CacheItem =
						APSV.DataLayer.ClientSIMIMEI.Get(
							.UsedFromDateFilterDatePicker.Value,
							.UsedToDateFilterDatePicker.Value,
							.ClientIDFilterComboBox.SelectedValue,
							.IsUsedFilterCheckBox.IsChecked.Value,
							.IsUnusedFilterCheckBox.IsChecked.Value,
							.DBSearchTextFilterTextBox.Value)

					' A failed load becomes a ScreenDataException, which the Catch below turns
					' into abort-and-close.
					If Not Grid_DATA.CacheItem.Success Then _
						Throw New ScreenDataException(Grid_DATA.CacheItem)

					' Do not check permissions as the allowed activities are handled by this data binder control.
					.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Allow
	
					' Store the data table into the grid before adding columns for the other application fields.
					Dim dataTable As DataTable = Grid_DATA.CacheItem.Data
	
					' Add columns for the other application fields.
					' Ensure that this mirrors the ALLCOLUMN table in Grid_DATA.vb.
					dataTable.Columns.Add(
						New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) _
							With {.DefaultValue = True})
					dataTable.Columns.Add(
						New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) _
							With {.DefaultValue = False})
					dataTable.Columns.Add(
						New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) _
							With {.DefaultValue = False})
					dataTable.Columns.Add(
						New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) _
							With {.DefaultValue = False})
					dataTable.Columns.Add(
						New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) _
							With {.DefaultValue = ""})
	
					' If the grid contains validation errors (an error data table exists), add these rows to the grid data table.
					' Use ClientSIMIMEIID as the database key.
					If .Grid.ErrorData IsNot Nothing Then
	
						Dim _unableToRestoreRows As New List(Of String)
	
						' ErrorData is a clone of Grid.Data's structure, made in Grid_Save. The
						' ItemArray copies below rely on it having the same columns in the same
						' order as this table, including the five columns added above.
						For Each errorRow As DataRow In .Grid.ErrorData.Rows
	
							Dim _ClientSIMIMEIID? As Integer =
								errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientSIMIMEIID.ColumnName)
	
							' Field(Of Integer?) turns a DBNull key into Nothing. A row with no
							' key has never been saved, so it is re-added as a new row rather than
							' matched.
							If _ClientSIMIMEIID.HasValue Then
	
								' Locate the related grid row (if exists)
								' If found, re-add error to grid.
								' We cannot use the grid find row method as it is customised for each instance.
								Dim gridRows As IEnumerable(Of DataRow) =
									From row As DataRow In dataTable.Rows
									Where row.Field(Of Integer?)(
										Fields.Grid_Columns.ClientSIMIMEIID.ColumnName) = _ClientSIMIMEIID Select row
	
								' When a match is found, every value of the errored row replaces
								' the fresh database row. The user's pending values and error
								' flags win over the reloaded data.
								If Not gridRows.Any Then
	
									' Unable to locate a related grid row.
									Dim _Error As String = If(errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName), "")
	
									' Each entry gives the key, then the error text from its first
									' "*" onward.
									_unableToRestoreRows.Add(
										$"{Fields.Grid_Columns.ClientSIMIMEIID.ColumnName}: {_ClientSIMIMEIID}{vbNewLine}{If(_Error.IndexOf("*"c) >= 0, $"{_Error.Substring(_Error.IndexOf("*"c))}{vbNewLine}", "")}")
	
								Else
	
									' Update the existing row with the error.
									dataTable.Rows(dataTable.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
	
								End If
	
							Else
	
								' Add new errored row.
								Dim newRow As DataRow = dataTable.NewRow
								newRow.ItemArray = errorRow.ItemArray
								' Each new errored row is inserted at the top, so several of them
								' end up in reverse order. For example, rows A then B display as
								' B, A.
								dataTable.Rows.InsertAt(newRow, 0)
	
							End If
	
						Next
	
						If _unableToRestoreRows.Count > 0 Then
						
							MessageBoxHelper.ShowOK(
								$"Some row error(s) could not be displayed on the grid as the related grid " &
								$"row no longer exists. The related grid row may have been updated or deleted by " &
								$"another user.{vbNewLine}{vbNewLine}" &
								$"Rows affected:{vbNewLine}{vbNewLine}" &
								$"{String.Join(vbNewLine, _unableToRestoreRows.ToArray)}")

						End If
						
						' The error button is enabled only if at least one error row made it back
						' onto the grid. For example, 3 error rows of which 3 could not be
						' restored gives Deny, while 3 rows with 1 unrestorable gives AllowCustom.
						If .Grid.ErrorData.Rows.Count > _unableToRestoreRows.Count Then
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowCustom
							
						Else
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Deny
							
						End If
	
						' The grid stays dirty while restored error rows are present, so Grid_Save
						' does not return early on the next save.
						.Grid.IsDirty = True
	
					Else
	
						' There is no errored grid data to process.
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Deny
						.Grid.IsDirty = False
	
					End If

					' The errors have now been merged into the table. Clearing ErrorData stops a
					' later refresh from restoring them a second time, and Grid_Save creates it
					' again on the next failure.
					.Grid.ErrorData = Nothing
				
					' Refresh the grid with the data table
					.Grid.RefreshGrid(dataTable)

					' Apply permissions to the grid.
					.Grid.ControlPermissions.ApplyPermissionType()
			
				Catch ex As ScreenDataException

					' Abort to top of screen.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

				Catch ex As Exception

					' Abort to top of screen.
					_cfg.SetAbortAndClose(ex)

				Finally

					' Handle abort and close.
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

				End Try
	
			End With
	
		End Sub

		''' <summary>
		''' This method applies the filters on screen initialisation and sets them to default values (if the information supplied for initialisation is invalid). 
		''' </summary>
		''' <remarks></remarks>
		Public Sub RefreshMainFilters()
	
			With _cfg.Fields

				' Don't trigger events when we set values and update the 'dirty' flag.
				WFSV.IsSuppressEvents = True

				If Not _cfg.IsInitialised Then
				
					' Filters are reset only on first load. Later refreshes keep the user's filter
					' choices.
					.ClientIDFilterComboBox.SelectedValue = Nothing
					.DBSearchTextFilterTextBox.Value = Nothing
					.UsedFromDateFilterDatePicker.Value = Nothing
					.UsedToDateFilterDatePicker.Value = Nothing
					.IsUsedFilterCheckBox.IsChecked = False
					.IsUnusedFilterCheckBox.IsChecked = False
					
				End If

				' Request the data for the ClientID dropdown.
				FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get
				If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
				
				' ClientID - Source from DB cache and add mandatory validator
				.ClientIDFilterComboBox.Initialize(
					FILTER_PANEL_DATA.ClientID_CACHEITEM.Data,
					Silos.Client_SimpleList.Fields.CLIENTID,
					Silos.Client_SimpleList.Fields.CLIENTNAME)

				' If a spawn call was used to open the screen, set the initial SelectedValue.
				If Not _cfg.IsInitialised AndAlso
						_cfg.SpawnParameters.HasSpawnCallValue Then

					' A spawn call supplies the client, which fills the mandatory filter and lets
					' the filter button be enabled below.
					.ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID

				End If

				' If not a spawn call, set the initial value of IsUsed to false. 
				If Not _cfg.IsInitialised AndAlso
					Not _cfg.SpawnParameters.HasSpawnCallValue Then

					.IsUsedFilterCheckBox.IsChecked = False
					
				End If

				' If not a spawn call, set the initial value of IsUnused to false. 
				If Not _cfg.IsInitialised AndAlso
					Not _cfg.SpawnParameters.HasSpawnCallValue Then

					.IsUnusedFilterCheckBox.IsChecked = False
					
				End If

				' Allow events again.
				WFSV.IsSuppressEvents = False

				' This check runs after events are allowed again. The filter button is usable only
				' while ClientID is chosen and any dates are within their picker bounds.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
				End If

			End With

		End Sub

		''' <summary>
		''' This method checks if the inputs to the filters are valid.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Filters_IsValid() As Boolean

			With _cfg.Fields

				' ClientID - Validate for mandatory entry
				If Not .ClientIDFilterComboBox.SelectedValue.HasValue Then Return False

				' UsedFromDate
				If .UsedFromDateFilterDatePicker.Value.HasValue AndAlso
					.UsedFromDateFilterDatePicker.Value < .UsedFromDateFilterDatePicker.MinValue Then Return False

				If .UsedFromDateFilterDatePicker.Value.HasValue AndAlso
					.UsedFromDateFilterDatePicker.Value > .UsedFromDateFilterDatePicker.MaxValue Then Return False

				' UsedToDate
				If .UsedToDateFilterDatePicker.Value.HasValue AndAlso
					.UsedToDateFilterDatePicker.Value < .UsedToDateFilterDatePicker.MinValue Then Return False

				If .UsedToDateFilterDatePicker.Value.HasValue AndAlso
					.UsedToDateFilterDatePicker.Value > .UsedToDateFilterDatePicker.MaxValue Then Return False

			End With

			Return True

		End Function

		''' <summary>
		''' This function checks if the grid needs saving and if so, loops through the grid dataset making changes in the database as needed.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Grid_Save() As Boolean

			With _cfg.Fields

				' Only update the grid if it needs updating, otherwise exit immediately with the current status.
				If Not .Grid.IsDirty Then Return .Grid.IsSuccess

				' Reset the results.
				.Grid.ResetCounts()

				' Process deleted grid rows.
				For Each deletedRow As DataRow In
					.Grid.Data.AsEnumerable.Where(Function(row As DataRow) _
						row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).
					Select(Function(row As DataRow) row)

					' Call the delete process for all selected rows.
					Dim deleteResult As ProcResult =
						APSV.DataLayer.ClientSIMIMEI.Delete(
							deletedRow.Field(Of Integer?)(Silos.ClientSIMIMEI.Fields.CLIENTSIMIMEIID), Nothing)

					' Only non-validation failures are logged. Validation messages reach the user
					' through the row's error text.
					If Not deleteResult.Success Then

						' Log error
						If deleteResult.IsNotValidation Then _
							MainForm.LogScreenProcResultError(deleteResult)

						' The delete failed; remove it from 'deleted' grid and add to 'error' grid
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteResult.UserErrorMessage())
						deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						' Create error grid if it does not already exist.
						If .Grid.ErrorData Is Nothing Then
							' Clone copies the columns but not the rows, so the error table starts
							' empty with a matching schema.
							.Grid.ErrorData = .Grid.Data.Clone
						End If

						' Import the deleted row into the error grid, update the counters and continue processing
						' deleted grid rows.
						.Grid.ErrorData.ImportRow(deletedRow)
						' ImportRow adds a copy; the original row is still in Grid.Data.
						.Grid.ErrorCount += 1

					Else

						' The delete succeeded - update the counters.
						.Grid.SuccessCount += 1

					End If

				Next

			End With

			' Return the save status.
			Return _cfg.Fields.Grid.IsSuccess

		End Function

	End Class

End Namespace
