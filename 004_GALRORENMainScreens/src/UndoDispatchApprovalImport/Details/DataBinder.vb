' Loads the data for the undo dispatch approval import details screen from the data layer into the
' screen's shared field set, and builds the two import grids. RefreshControls resets the fields on
' the first pass and takes the dispatch order ID from the spawn parameters. It then calls
' LoadScreenData to cache the single dispatch order row and copies its name and three flags into
' the fields while field events are suppressed. Each grid refresh method loads its rows for the
' same dispatch order ID, adds five bookkeeping columns, merges in any pending error rows and
' passes the table to the grid. A failure in either grid method sets the configuration to abort
' and close, and a critical screen error is then reported.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.DataGrid
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Templates
Imports GALROREN.Common.Validators

Namespace UndoDispatchApprovalImport.Details 


	Public Class DataBinder

		''' <summary>
		''' Shared with the screen; holds the fields, spawn parameters, the initialised flag and the
		''' abort state that every method here reads or writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared by the constructor and again at the end of every RefreshControls pass.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub


		''' <summary>
		''' Caches the dispatch order row in SCREENDATA for RefreshControls to read; without an ID
		''' the cache is set to Nothing, so no row from an earlier order is read.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields

				' + Get from Database (if it exists)
				If .DispatchOrderID.HasValue Then
					Dim dispatchOrderItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)
					' A failed call and a call that did not return exactly one row both throw,
					' differing only in the second constructor flag.
					If Not dispatchOrderItem.Success Then Throw New ScreenDataException(dispatchOrderItem, False, False)
					If Not dispatchOrderItem.IsSingleRow Then Throw New ScreenDataException(dispatchOrderItem, True, False)
					SCREENDATA.CacheItem = dispatchOrderItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If


			End With
		End Sub


		''' <summary>
		''' Must run before the grid refreshes on the first pass, because it sets the
		''' DispatchOrderID that they filter on.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Setting the field values below would otherwise raise their change events; the
				' flag is turned off again on both exit paths.
				WFSV.IsSuppressEvents = True

				' Only the first pass clears the fields and seeds the ID from the spawn
				' parameters; later refreshes keep the current ID and simply reload its row.
				If Not _cfg.IsInitialised Then
					' Reset all of the display fields
					.DispatchOrderFullName = Nothing
					.DispatchOrderID = Nothing

					.HasNoUndoDispatchApprovalImport = False
					.HasUndoDispatchApprovalImport_InvalidImport = False
					.HasUndoDispatchApprovalImport_ValidImport = False


					' Set the Top Level ID
					.DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID

				End If

				' Load the screen data from the database
				LoadScreenData()

				' If the .Abort property is TRUE then forget about everything because we are closing the screen
				If _cfg.IsAbortAndClose Then
					' Re-enables events before the early return, so the suppression flag is not
					' left on when the screen is closing.
					WFSV.IsSuppressEvents = False
					Return
				End If

				' + Selection string fields

				If .DispatchOrderID.HasValue Then
					' Each value is read from the one cached dispatch order row, whose single-row
					' shape LoadScreenData has already checked.
					.DispatchOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERFULLNAME, True)
				End If


				' + Simple (unformatted) selection fields
				If .DispatchOrderID.HasValue Then
					' Without an ID the three flags keep their current values, which are False
					' after the first-pass reset.
					.HasNoUndoDispatchApprovalImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.HASNOUNDODISPATCHAPPROVALIMPORT, True)
				End If


				' + Simple (unformatted) selection fields
				If .DispatchOrderID.HasValue Then
					.HasUndoDispatchApprovalImport_InvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.HASUNDODISPATCHAPPROVALIMPORT_INVALIDIMPORT, True)
				End If


				' + Simple (unformatted) selection fields
				If .DispatchOrderID.HasValue Then
					.HasUndoDispatchApprovalImport_ValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.HASUNDODISPATCHAPPROVALIMPORT_VALIDIMPORT, True)
				End If


				WFSV.IsSuppressEvents = False

				' The freshly loaded values match the database, so the binder starts clean.
				IsDirty = False

			End With

		End Sub


		Public Sub SetControlInitialValues()
		End Sub


		''' <summary>
		''' Rebuilds the valid-import grid for the current dispatch order and merges in any error
		''' rows still held on the grid, then sets the grid and error button permissions.
		''' </summary>
		Public Sub Refresh_UndoDispatchApproval_ValidImportGrid()

			With _cfg.Fields

				Try

					If .DispatchOrderID.HasValue Then

						' Load the cacheItem from the database

						UndoDispatchApproval_ValidImportGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.UndoDispatchApproval_ValidImport.Get(.DispatchOrderID)
						' Thrown here so the catch below turns it into an abort and close with the
						' data-layer details.
						If Not UndoDispatchApproval_ValidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(UndoDispatchApproval_ValidImportGrid_DATA.CacheItem, False, False)

						.UndoDispatchApproval_ValidImportGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write

						Dim data = UndoDispatchApproval_ValidImportGrid_DATA.CacheItem.Data
						With data

							' Because existing rows receive the column defaults, every loaded row
							' starts valid, not deleted, unchanged and with empty error text.
							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
								.DefaultValue = True
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
								.DefaultValue = False
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
								.DefaultValue = False
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
								.DefaultValue = False
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
								.DefaultValue = ""
							})


							' Error rows left on the grid from an earlier pass are merged into the
							' new data here.
							If Not _cfg.Fields.UndoDispatchApproval_ValidImportGrid.ErrorData Is Nothing Then
								Dim NotExists As New List(Of String)
								For Each row As DataRow In _cfg.Fields.UndoDispatchApproval_ValidImportGrid.ErrorData.Rows
									' Example: error rows with IDs 5 (still loaded) and 9 (gone),
									' plus one without an ID. Row 5 is overwritten, 9 is listed as
									' missing, and the row without an ID is inserted at the top.
									' Three error rows against one missing makes the error button
									' read-only.
									Dim searchID = row.Field(Of Integer?)(Fields.UndoDispatchApproval_ValidImportGrid_Columns.UndoDispatchApprovalImportID.ColumnName)
									If searchID.HasValue Then

										Dim filteredRows = From row1 As DataRow In .Rows() Where row1.Field(Of Integer?)(Fields.UndoDispatchApproval_ValidImportGrid_Columns.UndoDispatchApprovalImportID.ColumnName) = searchID Select row1

										If filteredRows.Any() Then
											' ItemArray copies values by position, so the columns
											' of ErrorData must be in the same order as this table
											' after the five columns above are added.
											.Rows(.Rows.IndexOf(filteredRows(0))).ItemArray = row.ItemArray
											Continue For
										Else
											Dim errorText = row.Field(Of String)(Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

											' Each missing entry shows the ID and the error text
											' from its first asterisk onwards.
											NotExists.Add($"{Fields.UndoDispatchApproval_ValidImportGrid_Columns.UndoDispatchApprovalImportID.ColumnName}: {searchID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
											Continue For
										End If
									End If

									Dim NewRow = .NewRow
									NewRow.ItemArray = row.ItemArray
									' Error rows without an ID have nothing to match, so they are
									' added as new rows at index 0.
									.Rows.InsertAt(NewRow, 0)
								Next

								If NotExists.Count > 0 Then
									' One dialog lists every error row whose grid row was not
									' found.
									MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, NotExists.ToArray)}", False)
								End If

								' Determine if error dialog can be shown

								If _cfg.Fields.UndoDispatchApproval_ValidImportGrid.ErrorData.Rows.Count > NotExists.Count Then
									' The error button is shown read-only if at least one error
									' row reached the grid, and hidden if all of them were
									' missing.
									Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
								Else
									Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
								End If

								' The grid counts as changed whenever error rows were merged in,
								' and as clean when there were none.
								_cfg.Fields.UndoDispatchApproval_ValidImportGrid.IsDirty = True
							Else
								Fields.UndoDispatchApproval_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
								_cfg.Fields.UndoDispatchApproval_ValidImportGrid.IsDirty = False
							End If

							' Clearing ErrorData means the merge happens once; the next refresh
							' shows only database rows.
							_cfg.Fields.UndoDispatchApproval_ValidImportGrid.ErrorData = Nothing
							_cfg.Fields.UndoDispatchApproval_ValidImportGrid.RefreshGrid(data, Nothing)

						End With

						' With an order loaded the grid is writable; with no ID it is hidden and
						' no data is fetched.
						.UndoDispatchApproval_ValidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Write


					Else
						.UndoDispatchApproval_ValidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible

					End If

					' Applies the permission values set above to the grid control.
					.UndoDispatchApproval_ValidImportGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					' Screen data failures pass on their message, parameter text and user message;
					' any other exception passes only itself.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

				Finally
					' The flag lives on the shared configuration, so an abort set before this
					' method ran is also reported here.
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)

					End If
				End Try 
			End With
		End Sub

		''' <summary>
		''' Follows the same steps as the valid-import refresh, but for the invalid-import data and
		''' its grid columns.
		''' </summary>
		Public Sub Refresh_UndoDispatchApproval_InvalidImportGrid()

			With _cfg.Fields

				Try

					If .DispatchOrderID.HasValue Then

						' Load the cacheItem from the database

						UndoDispatchApproval_InvalidImportGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.UndoDispatchApproval_InvalidImport.Get(.DispatchOrderID)
						' A failed load is caught below and ends in abort and close.
						If Not UndoDispatchApproval_InvalidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(UndoDispatchApproval_InvalidImportGrid_DATA.CacheItem, False, False)

						.UndoDispatchApproval_InvalidImportGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Write

						Dim data = UndoDispatchApproval_InvalidImportGrid_DATA.CacheItem.Data
						With data

							' The same five bookkeeping columns and defaults as the valid grid, so
							' the error rows merged next must follow this layout.
							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
								.DefaultValue = True
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
								.DefaultValue = False
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
								.DefaultValue = False
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
								.DefaultValue = False
							})

							.Columns.Add(New DataColumn(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
								.DefaultValue = ""
							})


							If Not _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.ErrorData Is Nothing Then
								Dim NotExists As New List(Of String)
								For Each row As DataRow In _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.ErrorData.Rows
									Dim searchID = row.Field(Of Integer?)(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.UndoDispatchApprovalImportID.ColumnName)
									If searchID.HasValue Then

										Dim filteredRows = From row1 As DataRow In .Rows() Where row1.Field(Of Integer?)(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.UndoDispatchApprovalImportID.ColumnName) = searchID Select row1

										If filteredRows.Any() Then
											' Copies the error row's values by position over the
											' matching row, keeping its place in the grid.
											.Rows(.Rows.IndexOf(filteredRows(0))).ItemArray = row.ItemArray
											Continue For
										Else
											Dim errorText = row.Field(Of String)(Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

											NotExists.Add($"{Fields.UndoDispatchApproval_InvalidImportGrid_Columns.UndoDispatchApprovalImportID.ColumnName}: {searchID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
											Continue For
										End If
									End If

									Dim NewRow = .NewRow
									NewRow.ItemArray = row.ItemArray
									.Rows.InsertAt(NewRow, 0)
								Next

								If NotExists.Count > 0 Then
									MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, NotExists.ToArray)}", False)
								End If

								' Determine if error dialog can be shown

								If _cfg.Fields.UndoDispatchApproval_InvalidImportGrid.ErrorData.Rows.Count > NotExists.Count Then
									' Read-only when some error rows were placed, and hidden when
									' every one was missing.
									Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
								Else
									Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
								End If

								_cfg.Fields.UndoDispatchApproval_InvalidImportGrid.IsDirty = True
							Else
								Fields.UndoDispatchApproval_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
								_cfg.Fields.UndoDispatchApproval_InvalidImportGrid.IsDirty = False
							End If

							' Cleared so the pending errors are merged only on this refresh.
							_cfg.Fields.UndoDispatchApproval_InvalidImportGrid.ErrorData = Nothing
							_cfg.Fields.UndoDispatchApproval_InvalidImportGrid.RefreshGrid(data, Nothing)

						End With

						.UndoDispatchApproval_InvalidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Write


					Else
						.UndoDispatchApproval_InvalidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible

					End If

					.UndoDispatchApproval_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

				Catch ex As Exception
					_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

				Finally
					' Any abort state, from this method or an earlier step, ends in a critical
					' error on the main form.
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)

					End If
				End Try 
			End With
		End Sub


		''' <summary>
		''' Returns Nothing until RefreshControls has loaded a name for the current dispatch order.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.DispatchOrderFullName
		End Function


	End Class

End Namespace
