Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures

Namespace Title.List

	''' <summary>
	''' Loads and saves the titles grid (written after AssetType.List), and carries rows that failed to save into the next load
	''' so their errors can be shown again.
	''' </summary>
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		''' <summary>
		''' Reloads from the data layer, merges in rows kept from failed saves, then clears them so
		''' they are shown only once. Any failure ends in SetAbortAndClose, and the Finally block
		''' closes the screen.
		''' </summary>
		Public Sub Refresh_Grid()

			Dim f As Fields = _cfg.Fields

			Try

				'Setup the grid's cache
				Grid_DATA.CacheItem = Helpers.APSV.DataLayer.Title.Get()

				'If the cache item is not successful for ANY REASON, then throw the exception
				If Grid_DATA.CacheItem.Success = False Then
					Throw New ScreenDataException(Grid_DATA.CacheItem)
				End If

				' Allow the grid at runtime
				f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Allow

				' This is where we load the cache item's DB data
				Dim gridData As DataTable = Grid_DATA.CacheItem.Data

				'Add all internal system columns to the DB data
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
				' Adding columns with a DefaultValue fills every loaded row, so each row starts
				' valid, not deleted, unchanged and error-free.
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
				gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

				' Add any pre-existing row errors to the grid data (if they exist & have been passed via the known tables due to failed updates)
				If f.Grid.ErrorData IsNot Nothing Then

					Dim messages As List(Of String) = New List(Of String)

					For Each errorRow As DataRow In f.Grid.ErrorData.Rows

						' Field(Of Integer?) reads DBNull as Nothing instead of throwing, which is
						' how rows with no ID are told apart.
						Dim _rowID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TitleID.ColumnName)

						If _rowID IsNot Nothing Then

							'Try and find the row in the current grid data
							Dim matchingRows = From row As DataRow In gridData.Rows
											  Let _filterField As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.TitleID.ColumnName)
											  Where _filterField = _rowID
											  Select row

							If matchingRows.Any = False Then
								'Here, the matching row cannot be found as it must have changed order or been deleted by another user
								Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
								' Only the error text from the first "*" onward is listed under
								' the row's ID.
								messages.Add($"{Fields.Grid_Columns.TitleID.ColumnName}: {_rowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c))}{vbNewLine}")
								Continue For

							Else
								'Here, the matching row can be found in the grid, so copy the errored row data to the grid data row
								Dim rowIndex As Integer = gridData.Rows.IndexOf(matchingRows(0))
								' ItemArray copies values by position, so ErrorData must keep the
								' same column order as gridData, internal columns included.
								gridData.Rows(rowIndex).ItemArray = errorRow.ItemArray
							End If

						Else
							' A kept row with no ID cannot match a loaded row, so it is added as a
							' fresh row at the top of the grid.
							Dim _newRow As DataRow = gridData.NewRow
							_newRow.ItemArray = errorRow.ItemArray
							gridData.Rows.InsertAt(_newRow, 0)
						End If

					Next

					'Only alert the user once that not all errors shown on the grid
					If messages.Count > 0 Then
						MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, messages.ToArray)}")
					End If

					'Show the errors column when needed
					If f.Grid.ErrorData.Rows.Count > messages.Count Then
						' Show the errors column
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowAfterAuthentication
					Else
						' Hide the errors column
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
					End If

					' Mark the grid as being dirty
					f.Grid.IsDirty = True

				Else

					'Hide the error column & make the grid as not dirty
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
					' No rows were carried over, so there are no pending edits.
					f.Grid.IsDirty = False

				End If

				'Clear out any row errors from memory to ensure we no longer pass them back to the grid
				f.Grid.ErrorData = Nothing

				' Refresh the grid with the data
				f.Grid.RefreshGrid(gridData, Nothing)

				' Apply permissions
				f.Grid.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'Close the form if we need to exit
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Saves each changed row not flagged as deleted (the Title silo has no Delete). When the
		''' grid is not dirty, the counts are not reset and keep the values from the previous save.
		''' </summary>
		Public Function Grid_Save() As Boolean

			' Put together a local variables object to help with code readability
			Dim f As Fields = _cfg.Fields

			' Only do the save when the grid is dirty
			If f.Grid.IsDirty = True Then

				' Reset the grid data counts
				f.Grid.ResetCounts()

				' Updated rows here
				For Each changedRow As DataRow In From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row

					' Save the row off the database
					Dim result = Helpers.APSV.DataLayer.Title.Save(
						changedRow.Field(Of Integer?)(Silos.Title.Fields.TITLEID),
						changedRow.Field(Of String)(Silos.Title.Fields.TITLENAME))

					' Handle the result from the save below
					If result.Success = False Then
						'It's a grid-level error as the grid itself is generating the edits/message content
						If result.IsNotValidation = True Then MainForm.LogScreenProcResultError(result)
						' The flag and text are set first so the imported copy keeps them.
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
						changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' Place the changed row into the ErrorData DataTable so we retail it for later
						If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
						f.Grid.ErrorData.ImportRow(changedRow)

						' Update the grid's error count
						f.Grid.ErrorCount += 1
					Else

						' Update the grid's success count
						f.Grid.SuccessCount += 1

					End If

				Next

			End If

			Return f.Grid.IsSuccess

		End Function

	End Class

End Namespace
