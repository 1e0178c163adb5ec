' Loads one sales order into the screen's field set and fills two grids with that order's valid
' and invalid import lines. RefreshControls seeds the order ID from the spawn parameters on first
' use, fetches the order into SCREENDATA.CacheItem through LoadScreenData, and copies its columns
' into _cfg.Fields. Each grid refresh reads that same SalesOrderID, so it only shows data after
' RefreshControls has set it. Each grid refresh also merges any error rows left from a failed save
' back into freshly fetched data.
Imports GALROREN.Common
Imports GALROREN.Common.Resources
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Base

#Region " Screen Cache Item Declarations "

#End Region

Namespace SalesOrderLineImport.Details

	''' <summary>
	''' Binds the screen's fields and grids to data-layer results, sharing the screen's
	''' configuration object with the rest of the screen.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' The screen configuration; its Fields, initialisation flag and abort state are read and
		''' written by every method here.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Starts False and is reset to False after each RefreshControls, so freshly loaded values
		''' count as unchanged.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Throws ScreenDataException when the fetch fails or returns anything other than exactly
		''' one row, with the second flag set only in the row-count case. With no SalesOrderID it
		''' clears the cache, which the HasValue guards in RefreshControls rely on. Nothing is
		''' caught here, so failures reach the caller of RefreshControls.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields
				If .SalesOrderID.HasValue Then

					Dim cacheItem = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)

					If Not cacheItem.Success Then
						Throw New ScreenDataException(cacheItem, False, False)
					ElseIf Not cacheItem.IsSingleRow Then
						Throw New ScreenDataException(cacheItem, True, False)
					End If

					SCREENDATA.CacheItem = cacheItem

				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		Public Sub RefreshControls()

			With _cfg.Fields
				' Field assignments below would otherwise fire change handlers while the screen is
				' only loading.
				Settings.WFSV.IsSuppressEvents = True

				' Only on the first refresh are the fields cleared and the order ID taken from the
				' spawn parameters; later refreshes keep the current ID.
				If Not _cfg.IsInitialised Then
					.ConsignmentClientName = Nothing
					.HasInvalidImport = False
					.HasNoSalesOrderLineImport = False
					.HasValidImport = False
					.SalesOrderFullName = Nothing
					.SalesOrderID = Nothing
					.SalesOrderNo = Nothing

					.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
				End If

				LoadScreenData()
				If _cfg.IsAbortAndClose Then
					' Events are re-enabled before the early exit so the screen does not stay
					' suppressed after an abort.
					Settings.WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Each copy is guarded because SCREENDATA.CacheItem is Nothing when there is no
				' order ID; without an ID the fields keep their cleared or previous values.
				If .SalesOrderID.HasValue Then .ConsignmentClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTNAME, True)
				If .SalesOrderID.HasValue Then .HasInvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.HASINVALIDIMPORT, True)
				If .SalesOrderID.HasValue Then .HasNoSalesOrderLineImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.HASNOSALESORDERLINEIMPORT, True)
				If .SalesOrderID.HasValue Then .HasValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.HASVALIDIMPORT, True)
				If .SalesOrderID.HasValue Then .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)
				If .SalesOrderID.HasValue Then .SalesOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.SALESORDERNO, True)

				Settings.WFSV.IsSuppressEvents = False
				IsDirty = False
			End With
		End Sub

		Public Sub SetControlInitialValues()

		End Sub

		''' <summary>
		''' Fetches the valid import lines, adds status and error columns, restores pending error
		''' rows, then rebinds the grid and sets its permissions. With no order ID the grid is
		''' simply hidden.
		''' </summary>
		Public Sub Refresh_SalesOrderLine_ValidImportGrid()

			With _cfg.Fields
				Try

					If .SalesOrderID.HasValue Then
						SalesOrderLine_ValidImportGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ValidImport.Get(.SalesOrderID)
						If Not SalesOrderLine_ValidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderLine_ValidImportGrid_DATA.CacheItem)
						.SalesOrderLine_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

						Dim dt = SalesOrderLine_ValidImportGrid_DATA.CacheItem.Data
						'Add in any columns which require error text information presentation
						With dt.Columns
							' Adding these columns with defaults gives every fetched row the
							' values valid, not deleted, unchanged, no error flag and empty error
							' text. Merged error rows then overwrite them where they apply.
							.Add(New DataColumn(Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Add(New DataColumn(Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Add(New DataColumn(Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Add(New DataColumn(Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Add(New DataColumn(Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With

						' ErrorData holds rows returned from an earlier failed save. When it is
						' present, those rows are put back so the user sees their edits and the
						' error text.
						If .SalesOrderLine_ValidImportGrid.ErrorData IsNot Nothing Then
							Dim failedUpdateMessages As New List(Of String)

							'Loop through the error rows and merge with our cached item data
							For Each dr As DataRow In .SalesOrderLine_ValidImportGrid.ErrorData.Rows
								' A row with an ImportOrderLineID belongs to an existing line. A
								' row without one was newly added and never saved.
								Dim ImportOrderLineID As Integer? = dr.Field(Of Integer?)(Fields.SalesOrderLine_ValidImportGrid_Columns.ImportOrderLineID.ColumnName)
								If ImportOrderLineID.HasValue Then

									' Looks up the existing line by ID in the fresh data; only the
									' first match is used.
									Dim querydt = (From row As DataRow In dt.Rows
										Where row.Field(Of Integer?)(Fields.SalesOrderLine_ValidImportGrid_Columns.ImportOrderLineID.ColumnName) = ImportOrderLineID
										Select row)
									If Not querydt.Any Then
										'Add the exception to the message display
										Dim errorText As String = dr.Field(Of String)(Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' Keeps the error text from the first '*' onward. For
										' example, "Save failed *Qty required" is reported as
										' "*Qty required" under the ID line.
										failedUpdateMessages.Add($"{Fields.SalesOrderLine_ValidImportGrid_Columns.ImportOrderLineID.ColumnName}: {ImportOrderLineID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & Nothing)
										Continue For
									End If
									' Overwrites the whole fetched row with the error row's
									' values, restoring the user's edits together with the error
									' columns.
									dt.Rows(dt.Rows.IndexOf(querydt(0))).ItemArray = dr.ItemArray

								Else
									'Add the row to the datatable
									Dim newDR = dt.NewRow
									newDR.ItemArray = dr.ItemArray
									' New rows go in at index 0, so their order flips. Error rows
									' A then B end up shown as B above A.
									dt.Rows.InsertAt(newDR, 0)
								End If
							Next

							' All unmatched lines are reported together in one message rather than
							' one box per row.
							If failedUpdateMessages.Count > 0 Then
								'Notify the user about the failed updates
								Call MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, failedUpdateMessages.ToArray)}")
							End If

							' The error button column is shown only if at least one error row
							' landed on the grid. For example, 3 error rows with 1 unmatched gives
							' 3 > 1, so the column is viewable; with 3 unmatched it is hidden.
							' Rows without an ID never add to the unmatched count.
							If .SalesOrderLine_ValidImportGrid.ErrorData.Rows.Count > failedUpdateMessages.Count Then
								Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
							Else
								Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							' Marks the grid dirty because the restored rows are edits that have
							' still not been saved.
							.SalesOrderLine_ValidImportGrid.IsDirty = True
						Else
							Fields.SalesOrderLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.SalesOrderLine_ValidImportGrid.IsDirty = False
						End If
						' Cleared so the next refresh does not merge the same errors again.
						.SalesOrderLine_ValidImportGrid.ErrorData = Nothing

						.SalesOrderLine_ValidImportGrid.RefreshGrid(dt, Nothing)

						' The grid is shown only when an order is loaded; otherwise it is hidden
						' below.
						.SalesOrderLine_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
					Else
						.SalesOrderLine_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					' The permission changes above have no visible effect until they are applied.
					.SalesOrderLine_ValidImportGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					' Carries the data-layer details and user message into the abort state. Any
					' other exception is recorded without them.
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					' Runs whether or not an exception occurred, so an abort set here or earlier
					' always triggers the critical-error path.
					If _cfg.IsAbortAndClose Then Call MainForm.ScreenCriticalError(_cfg)
				End Try
			End With
		End Sub

		''' <summary>
		''' Performs the same fetch, column setup, error-row merge and permission steps as the valid
		''' grid, but against the invalid import data and that grid's own columns.
		''' </summary>
		Public Sub Refresh_SalesOrderLine_InvalidImportGrid()

			With _cfg.Fields
				Try

					If .SalesOrderID.HasValue Then
						SalesOrderLine_InvalidImportGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_InvalidImport.Get(.SalesOrderID)
						If Not SalesOrderLine_InvalidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderLine_InvalidImportGrid_DATA.CacheItem)
						.SalesOrderLine_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

						Dim dt = SalesOrderLine_InvalidImportGrid_DATA.CacheItem.Data
						'Add in any columns which require error text information presentation
						With dt.Columns
							.Add(New DataColumn(Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
							.Add(New DataColumn(Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Add(New DataColumn(Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Add(New DataColumn(Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
							.Add(New DataColumn(Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
						End With

						If .SalesOrderLine_InvalidImportGrid.ErrorData IsNot Nothing Then
							Dim failedUpdateMessages As New List(Of String)

							'Loop through the error rows and merge with our cached item data
							For Each dr As DataRow In .SalesOrderLine_InvalidImportGrid.ErrorData.Rows
								Dim ImportOrderLineID As Integer? = dr.Field(Of Integer?)(Fields.SalesOrderLine_InvalidImportGrid_Columns.ImportOrderLineID.ColumnName)
								If ImportOrderLineID.HasValue Then

									Dim querydt = (From row As DataRow In dt.Rows
										Where row.Field(Of Integer?)(Fields.SalesOrderLine_InvalidImportGrid_Columns.ImportOrderLineID.ColumnName) = ImportOrderLineID
										Select row)
									' A matched ID is overwritten in place below. An unmatched ID
									' means the line no longer exists, so it is only reported.
									If Not querydt.Any Then
										'Add the exception to the message display
										Dim errorText As String = dr.Field(Of String)(Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										failedUpdateMessages.Add($"{Fields.SalesOrderLine_InvalidImportGrid_Columns.ImportOrderLineID.ColumnName}: {ImportOrderLineID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & Nothing)
										Continue For
									End If
									dt.Rows(dt.Rows.IndexOf(querydt(0))).ItemArray = dr.ItemArray

								Else
									'Add the row to the datatable
									Dim newDR = dt.NewRow
									newDR.ItemArray = dr.ItemArray
									dt.Rows.InsertAt(newDR, 0)
								End If
							Next

							If failedUpdateMessages.Count > 0 Then
								'Notify the user about the failed updates
								Call MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, failedUpdateMessages.ToArray)}")
							End If

							' Uses the same rule as the valid grid: the button column is viewable
							' only when some error rows matched or were inserted.
							If .SalesOrderLine_InvalidImportGrid.ErrorData.Rows.Count > failedUpdateMessages.Count Then
								Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
							Else
								Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							.SalesOrderLine_InvalidImportGrid.IsDirty = True
						Else
							Fields.SalesOrderLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.SalesOrderLine_InvalidImportGrid.IsDirty = False
						End If
						.SalesOrderLine_InvalidImportGrid.ErrorData = Nothing

						.SalesOrderLine_InvalidImportGrid.RefreshGrid(dt, Nothing)

						.SalesOrderLine_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Enabled
					Else
						.SalesOrderLine_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					End If

					.SalesOrderLine_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					If _cfg.IsAbortAndClose Then Call MainForm.ScreenCriticalError(_cfg)
				End Try
			End With
		End Sub

		''' <summary>
		''' Returns Nothing until RefreshControls has loaded an order's full name.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.SalesOrderFullName
		End Function

	End Class

End Namespace
