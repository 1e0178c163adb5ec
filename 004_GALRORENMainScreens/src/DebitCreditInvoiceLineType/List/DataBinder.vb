Imports GALROREN.Common
Imports GALROREN.Common.Controls
Imports GALROREN.Common.Context.ContextHelpers
Imports System.Transactions
Imports GALROREN.Common.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APHV
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers

Namespace DebitCreditInvoiceLineType.List

	''' <summary>
	''' Loads the invoice type filter and the line type grid, and saves deletes and sort orders.
	''' Written after Manufacturer.List's data binder.
	''' </summary>
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False


		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' re/fresh the grid data/combos
		''' </summary>
		''' <remarks></remarks>
		Public Sub Refresh_Grid()

			Dim _c = _cfg.Fields
			Try

				'Refresh data
				Grid_DATA.CacheItem = APSV.DataLayer.DebitCreditInvoiceLineType_List.Get(_c.InvoiceTypeIDFilterComboBox.SelectedValue)

				If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

				'Explicitly set the grid permissions to enabled so that changes can be made
				_c.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled


				Dim _table As DataTable = Grid_DATA.CacheItem.Data

				'Add the following columns to the reload table
				_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' Each added column's default fills the rows already loaded, so database rows
				' start valid, not deleted, unchanged and without error.
				_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				If Not _c.Grid.ErrorData Is Nothing Then

					'Error data is being returned to the grid, that we can re-add onto the grid datatable
					Dim _unknownRows As New List(Of String)

					For Each _errorRow As DataRow In _c.Grid.ErrorData.Rows

						'get the real row identifier to match against the rows returned from Get
						Dim _rid As Integer? = _errorRow.Field(Of Integer?)(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID.ColumnName)

						If _rid.HasValue Then
							Dim _refreshedRow = _table.Rows.Cast(Of Object).
								Select(Function(row) CType(row, DataRow)).
								Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.DebitCreditInvoiceLineTypeID.ColumnName) = _rid).
								Select(Function(row) row)
							If _refreshedRow.Any Then

								'Update the grid row with the error text
								Dim _idx = _table.Rows.IndexOf(_refreshedRow(0))

								' The error row replaces the refreshed database values, so the
								' user's unsaved edits, error flag and error text come back
								' together. Both tables must share one column layout; ErrorData is
								' cloned from the grid's data, which already has the columns added
								' above.
								_table.Rows(_idx).ItemArray = _errorRow.ItemArray

							Else
								Dim _errorText = _errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Only the part of the error text from the first "*" onward is
								' listed.
								_unknownRows.Add($"{Fields.Grid_Columns.DebitCreditInvoiceLineTypeID.ColumnName}: {_rid}{vbNewLine}{_errorText.Substring(_errorText.IndexOf("*"c))}{vbNewLine}")

							End If
						Else
							'This is a new row that has been added via the grid and hasn't been saved yet, and had errors.  It no longer exists
							'in the grid, so replace it and refresh current database data

							Dim _newRow As DataRow = _table.NewRow()

							_newRow.ItemArray = _errorRow.ItemArray

							' Unsaved rows have no ID to match against, so they are put back at
							' the top of the grid.
							_table.Rows.InsertAt(_newRow, 0)

						End If

					Next

					If _unknownRows.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbNewLine, _unknownRows.ToArray)}", False)
					End If

					' The error button is shown only when at least one error row was placed on the
					' grid.
					If _c.Grid.ErrorData.Rows.Count > _unknownRows.Count Then
						' show the error grid button
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					End If

					'Don't allow new records to be added whenever error records exist
					_c.Grid.IsInsertable = False
					' Marked dirty so Grid_Save, which does nothing on a clean grid, retries the
					' restored error rows on the next save.
					_c.Grid.IsDirty = True

				Else

					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
					_c.Grid.IsInsertable = True
					_c.Grid.IsDirty = False

				End If

				' Cleared so the next refresh does not reapply old errors. Grid_Save creates it
				' again on the first failed row.
				_c.Grid.ErrorData = Nothing

				_c.Grid.RefreshGrid(_table, Nothing)

				'Reapply design permissions
				_c.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
			Finally
				' Finally also runs after the catches, so any failure, including a failed combo
				' load, ends in the critical-error handling.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Loads the debit and credit invoice types into the filter; on first entry the filter starts
		''' empty. Events stay suppressed while the combo is filled.
		''' </summary>
		Public Sub RefreshMainFilters()
			Dim _c = _cfg.Fields
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			If Not _cfg.IsInitialised Then
				_c.InvoiceTypeIDFilterComboBox.SelectedValue = Nothing
			End If

			FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM = APSV.DataLayer.InvoiceType.Get(True)
			If Not FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM, False, False)
			_c.InvoiceTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InvoiceTypeID_CACHEITEM.Data, DAL.Silos.InvoiceType.Fields.INVOICETYPEID, DAL.Silos.InvoiceType.Fields.INVOICETYPENAME)
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			If Filters_IsValid() Then
				_c.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				_c.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
			End If
		End Sub

		''' <summary>
		''' The invoice type filter is required (IsRequired on the combo box).
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			Return _cfg.Fields.InvoiceTypeIDFilterComboBox.SelectedValue IsNot Nothing
		End Function

		''' <summary>
		''' save grid
		''' </summary>
		''' <remarks></remarks>
		Public Function Grid_Save() As Boolean

			Dim _c = _cfg.Fields

			If _c.Grid.IsDirty Then
				'Reset the record counts for error/success
				_c.Grid.ResetCounts()

				'PROCESS DELETES
				For Each _deleted In (From deletedRow In _c.Grid.Data.AsEnumerable Where deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select deletedRow)

					' Deletes run before changes. Each row is sent on its own, and a failed row is
					' counted and kept for redisplay without stopping the rest.
					Dim _r = APSV.DataLayer.DebitCreditInvoiceLineType.Delete(_deleted.Field(Of Integer?)(DAL.Silos.DebitCreditInvoiceLineType_List.Fields.DEBITCREDITINVOICELINETYPEID))

					If Not _r.Success Then
						If _r.IsNotValidation Then MainForm.LogScreenProcResultError(_r)
						'save error message
						_deleted.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, _r.UserErrorMessage(Nothing, Nothing))
						_deleted.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						If _c.Grid.ErrorData Is Nothing Then
							' Clone copies only the column layout. ImportRow then adds the failed
							' row with its values.
							_c.Grid.ErrorData = _c.Grid.Data.Clone
						End If
						_c.Grid.ErrorData.ImportRow(_deleted)

						_c.Grid.ErrorCount += 1
					Else
						_c.Grid.SuccessCount += 1
					End If

				Next

				'PROCESS CHANGES
				For Each _changed In (From changedRow In _c.Grid.Data.AsEnumerable Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault And changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault(True) = False Select changedRow)

					' Rows are only changed here by the sort buttons, so a change saves the row's sort
					' order. Deleted rows are skipped; a null deleted flag also counts as deleted.
					Dim _r = APSV.DataLayer.DebitCreditInvoiceLineType_SortOrder.Save(_changed.Field(Of Integer?)(DAL.Silos.DebitCreditInvoiceLineType_List.Fields.DEBITCREDITINVOICELINETYPEID), _changed.Field(Of Integer?)(DAL.Silos.DebitCreditInvoiceLineType_List.Fields.SORTORDER))
					If Not _r.Success Then
						If _r.IsNotValidation Then MainForm.LogScreenProcResultError(_r)

						'save error message
						_changed.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, _r.UserErrorMessage(Nothing, Nothing))
						_changed.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

						If _c.Grid.ErrorData Is Nothing Then
							_c.Grid.ErrorData = _c.Grid.Data.Clone
						End If
						_c.Grid.ErrorData.ImportRow(_changed)

						_c.Grid.ErrorCount += 1
					Else
						_c.Grid.SuccessCount += 1
					End If

				Next

			End If
			' When nothing was dirty, no save calls are made and the existing grid result is
			' returned.
			Return _c.Grid.IsSuccess
		End Function

	End Class

End Namespace
