' Loads one dispatch order for a detail screen, copies its import flags and subtitle into the
' shared configuration's Fields, and fills two import grids, one valid and one invalid, from the
' data layer. RefreshControls sets DispatchOrderID from the spawn parameters on the first pass, so
' it has to run before either grid refresh; each grid method reads that ID and does nothing with
' data when it is empty. Each grid refresh also merges the grid's pending ErrorData rows into the
' freshly fetched table. The grid methods catch every exception, record it through
' SetAbortAndClose and then report it with MainForm.ScreenCriticalError.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Schema.Tables
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace DispatchOrderImport.Details
	Public Class DataBinder
		''' <summary>
		''' Shared screen configuration; its Fields object holds the ID, flags, subtitle and grid
		''' controls that every method here reads or writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Cleared at the end of each RefreshControls, so it only reflects changes made since the
		''' last full refresh.
		''' </summary>
		Public Property IsDirty As Boolean = False

#Region "Class Setup"

		''' <summary>
		'''  Initializes the DataBinder.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region

#Region "Data Loading"

		''' <summary>
		'''  Loads all data required for the screen.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				'DispatchOrder Data
				If .DispatchOrderID.HasValue Then
					' The lookup must both succeed and return exactly one row; otherwise a
					' ScreenDataException is thrown, with an extra True argument when the
					' single-row check fails.
					Dim cacheItem = DataLayer.DispatchOrder.Get(.DispatchOrderID)
					If Not cacheItem.Success Then
						Throw New ScreenDataException(cacheItem)
					End If
					If Not cacheItem.IsSingleRow Then
						Throw New ScreenDataException(cacheItem, True)
					End If
					' RefreshControls reads the flag and subtitle values from this cached item.
					SCREENDATA.CacheItem = cacheItem
				Else
					' With no ID the cache is cleared; RefreshControls guards every read with
					' HasValue, so this Nothing is never dereferenced.
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

#End Region

		''' <summary>
		'''  Refresh Screen Controls.
		''' </summary>
		Public Sub RefreshControls()
			With _cfg.Fields
				'Suppress Control Events
				WFSV.IsSuppressEvents = True
				'Set Defaults
				If Not _cfg.IsInitialised Then
					'Clear Fields Class
					.DispatchOrderID = Nothing
					' Defaults are reset only before initialisation; after that the existing
					' DispatchOrderID is kept, so later refreshes reload the same record.
					.HasInvalidImport = False
					.HasNoDispatchOrderImport = False
					.HasValidImport = False
					.SubtitleText = Nothing

					'Setup Fields Class with Spawn Parameters
					.DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID
				End If

				'Load Screen Data
				LoadScreenData()
				' Events are re-enabled before the early exit so the screen is not left with its
				' events suppressed.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				'Load Control Data
				If .DispatchOrderID.HasValue Then .HasInvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DispatchOrder.Fields.HASINVALIDIMPORT)
				' Like the line above, each field is read only when an ID exists, because
				' CacheItem is Nothing otherwise.
				If .DispatchOrderID.HasValue Then .HasNoDispatchOrderImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DispatchOrder.Fields.HASNODISPATCHORDERIMPORT)
				If .DispatchOrderID.HasValue Then .HasValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DispatchOrder.Fields.HASVALIDIMPORT)

				' GetScreenSubTitle returns this value, so it stays Nothing until a record with an
				' ID has been loaded.
				If .DispatchOrderID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DispatchOrder.Fields.SUBTITLETEXT)

				' Re-Enable Control Events
				WFSV.IsSuppressEvents = False

				'Reset IsDirty Flag
				IsDirty = False
			End With
		End Sub

		''' <summary>
		'''  Set our control initial values.
		''' </summary>
		Public Sub SetControlInitialValues()
		End Sub

		''' <summary>
		'''  Refresh the DispatchOrder_ValidImportGrid grid control.
		''' </summary>
		Public Sub Refresh_DispatchOrder_ValidImportGrid()
			With _cfg.Fields
				Try
					' Without an ID the grid is only hidden, further down, and no data is fetched.
					If .DispatchOrderID.HasValue Then
						'Get DataTable for Grid
						DispatchOrder_ValidImportGrid_DATA.CacheItem = DataLayer.DispatchOrder_ValidImport.Get(.DispatchOrderID)
						' A failed fetch is thrown here and handled by the ScreenDataException
						' Catch below, which aborts the screen.
						If Not DispatchOrder_ValidImportGrid_DATA.CacheItem.Success Then
							Throw New ScreenDataException(DispatchOrder_ValidImportGrid_DATA.CacheItem)
						End If

						'Set the permission type...
						.DispatchOrder_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete

						'Refresh GridControl...
						Dim dtDispatchOrder As DataTable = DispatchOrder_ValidImportGrid_DATA.CacheItem.Data

						'Add Additional Columns
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						' These five working columns are added to every fetched table; the
						' defaults make each fetched row start as valid, not deleted, unchanged
						' and without an error.
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						'If Error Data...
						If .DispatchOrder_ValidImportGrid.ErrorData IsNot Nothing Then
							Dim invalidRows As New List(Of String)
							' Error rows from a failed save are merged back so the user sees them
							' again, matched to fetched rows by DispatchOrderImportID.
							For Each dr As DataRow In .DispatchOrder_ValidImportGrid.ErrorData.Rows
								Dim recordID = dr.Field(Of Integer?)(Fields.DispatchOrder_ValidImportGrid_Columns.DispatchOrderImportID.ColumnName)
								If recordID.HasValue Then
									' A row whose ID no longer exists in the fetched data cannot
									' be shown; its error text is kept from the first '*' onward
									' for the message. For "row 5 *Qty missing" that is "*Qty
									' missing". The text must contain '*', because IndexOf returns
									' -1 otherwise and Substring throws, which the general Catch
									' turns into an abort.
									Dim updateRows = From row As DataRow In dtDispatchOrder.Rows Where row.Field(Of Integer?)(Fields.DispatchOrder_ValidImportGrid_Columns.DispatchOrderImportID.ColumnName) = recordID Select row
									If Not updateRows.Any Then
										Dim value = dr.Field(Of String)(Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										invalidRows.Add($"{Fields.DispatchOrder_ValidImportGrid_Columns.DispatchOrderImportID.ColumnName}: {recordID}{vbCrLf}{$"{value.Substring(value.IndexOf("*"c))}{vbCrLf}"}")
									Else
										' ItemArray copies values by position, so ErrorData must
										' have the same column layout as this extended table.
										dtDispatchOrder.Rows(dtDispatchOrder.Rows.IndexOf(updateRows(0))).ItemArray = dr.ItemArray
									End If
								Else
									' Error rows without an ID were never saved and are re-added
									' at index 0. Each insert goes to the top, so error rows A
									' then B end up as B, A.
									Dim newRow = dtDispatchOrder.NewRow
									newRow.ItemArray = dr.ItemArray
									dtDispatchOrder.Rows.InsertAt(newRow, 0)
								End If
							Next
							If invalidRows.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, invalidRows.ToArray)}")
							End If

							' The error button shows read-only when at least one error row landed
							' on the grid. For example, 3 error rows with 1 unmatched gives 3 > 1,
							' so ReadOnly; 2 error rows with both unmatched gives Invisible.
							If .DispatchOrder_ValidImportGrid.ErrorData.Rows.Count > invalidRows.Count Then
								Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
							End If
							' The grid now holds restored unsaved rows, so it is marked dirty.
							.DispatchOrder_ValidImportGrid.IsDirty = True
						Else
							Fields.DispatchOrder_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
							.DispatchOrder_ValidImportGrid.IsDirty = False
						End If
						' ErrorData is cleared so the next refresh does not merge the same errors
						' again.
						.DispatchOrder_ValidImportGrid.ErrorData = Nothing

						.DispatchOrder_ValidImportGrid.RefreshGrid(dtDispatchOrder)
						' Only the design permission is set here; the ApplyPermissionType call
						' after the If applies it to the UI.
						.DispatchOrder_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWriteDelete

					Else
						.DispatchOrder_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
					End If

					'Perform All Security Role Checks & Apply UI changes
					.DispatchOrder_ValidImportGrid.ControlPermissions.ApplyPermissionType()
				Catch ex_sdex As ScreenDataException
					' A ScreenDataException passes its parameter text and user message through;
					' any other exception is recorded with just the exception.
					_cfg.SetAbortAndClose(ex_sdex, ex_sdex.Message, ex_sdex.ParameterText, ex_sdex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					' The Finally block reports a critical error whenever the abort flag is set,
					' including a flag that was already set before this call.
					If _cfg.IsAbortAndClose Then
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		'''  Refresh the DispatchOrder_InvalidImportGrid grid control.
		''' </summary>
		Public Sub Refresh_DispatchOrder_InvalidImportGrid()
			' Performs the same steps as the valid-import grid refresh, but with the
			' invalid-import data source, cache and column definitions.
			With _cfg.Fields
				Try
					If .DispatchOrderID.HasValue Then
						'Get DataTable for Grid
						DispatchOrder_InvalidImportGrid_DATA.CacheItem = DataLayer.DispatchOrder_InvalidImport.Get(.DispatchOrderID)
						If Not DispatchOrder_InvalidImportGrid_DATA.CacheItem.Success Then
							' A failed fetch aborts the screen through the Catch below.
							Throw New ScreenDataException(DispatchOrder_InvalidImportGrid_DATA.CacheItem)
						End If

						'Set the permission type...
						.DispatchOrder_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWriteDelete

						'Refresh GridControl...
						Dim dtDispatchOrder As DataTable = DispatchOrder_InvalidImportGrid_DATA.CacheItem.Data

						'Add Additional Columns
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						' These columns carry the same defaults as in the valid grid, so fetched
						' rows start valid, not deleted, unchanged and error-free.
						dtDispatchOrder.Columns.Add(New DataColumn(Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						'If Error Data...
						If .DispatchOrder_InvalidImportGrid.ErrorData IsNot Nothing Then
							Dim invalidRows As New List(Of String)
							For Each dr As DataRow In .DispatchOrder_InvalidImportGrid.ErrorData.Rows
								Dim recordID = dr.Field(Of Integer?)(Fields.DispatchOrder_InvalidImportGrid_Columns.DispatchOrderImportID.ColumnName)
								If recordID.HasValue Then
									Dim updateRows = From row As DataRow In dtDispatchOrder.Rows Where row.Field(Of Integer?)(Fields.DispatchOrder_InvalidImportGrid_Columns.DispatchOrderImportID.ColumnName) = recordID Select row
									If Not updateRows.Any Then
										Dim value = dr.Field(Of String)(Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' The error text must contain '*'; the message keeps only
										' the part from the first '*' onward.
										invalidRows.Add($"{Fields.DispatchOrder_InvalidImportGrid_Columns.DispatchOrderImportID.ColumnName}: {recordID}{vbCrLf}{$"{value.Substring(value.IndexOf("*"c))}{vbCrLf}"}")
									Else
										dtDispatchOrder.Rows(dtDispatchOrder.Rows.IndexOf(updateRows(0))).ItemArray = dr.ItemArray
									End If
								Else
									Dim newRow = dtDispatchOrder.NewRow
									newRow.ItemArray = dr.ItemArray
									' Unsaved error rows go to the top, which reverses their order
									' among themselves.
									dtDispatchOrder.Rows.InsertAt(newRow, 0)
								End If
							Next
							If invalidRows.Count > 0 Then
								MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, invalidRows.ToArray)}")
							End If

							' The error button shows read-only only if some error row was matched
							' or re-added, and is hidden otherwise.
							If .DispatchOrder_InvalidImportGrid.ErrorData.Rows.Count > invalidRows.Count Then
								Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
							End If
							.DispatchOrder_InvalidImportGrid.IsDirty = True
						Else
							Fields.DispatchOrder_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
							.DispatchOrder_InvalidImportGrid.IsDirty = False
						End If
						' Clearing ErrorData stops the next refresh from merging these errors
						' again.
						.DispatchOrder_InvalidImportGrid.ErrorData = Nothing

						.DispatchOrder_InvalidImportGrid.RefreshGrid(dtDispatchOrder)
						.DispatchOrder_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.ReadWriteDelete

					Else
						' Without a dispatch order ID this grid is hidden and no data is loaded.
						.DispatchOrder_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
					End If

					'Perform All Security Role Checks & Apply UI changes
					.DispatchOrder_InvalidImportGrid.ControlPermissions.ApplyPermissionType()
				Catch ex_sdex As ScreenDataException
					_cfg.SetAbortAndClose(ex_sdex, ex_sdex.Message, ex_sdex.ParameterText, ex_sdex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					If _cfg.IsAbortAndClose Then
						' Any abort recorded during this refresh, or earlier, is reported here.
						MainForm.ScreenCriticalError(_cfg)
					End If
				End Try
			End With
		End Sub

		''' <summary>
		'''  Gets the Screen's Title based on the Entity's Context Fields.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			' Returns the value stored by RefreshControls; it is Nothing before the first refresh
			' or when there is no dispatch order ID.
			Return _cfg.Fields.SubtitleText
		End Function
	End Class
End Namespace
