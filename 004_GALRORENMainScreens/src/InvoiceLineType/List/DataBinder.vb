Namespace InvoiceLineType.List
	Public Class DataBinder
		Private ReadOnly _cfg As Configuration

		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
		End Sub

		Public Sub Refresh_Grid()
			With _cfg.Fields
				Try
					Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.InvoiceLineType_List.Get()
					' A failed load throws here, and the Catch below aborts and closes the screen.
					If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
					.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Full

					Dim gridData As DataTable = Grid_DATA.CacheItem.Data

					' These state columns are added to every freshly loaded table. New rows start
					' valid, not deleted, unchanged, and with no error.
					gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
					gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
					gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
					If .Grid.ErrorData IsNot Nothing Then
						'Update any transient error data into the grid for new rows only
						Dim errorList As New List(Of String)
						For Each errorRow As DataRow In .Grid.ErrorData.Rows
							' Error rows with an ID are matched to reloaded rows by ID. The
							' matching row is replaced whole via ItemArray, so ErrorData must have
							' the same columns in the same order as gridData.
							Dim invoiceLineTypeID? As Integer = errorRow.Field(Of Integer?)(Fields.Grid_Columns.InvoiceLineTypeID.ColumnName)
							If invoiceLineTypeID.HasValue Then
								Dim validRows = (From row As DataRow In gridData.Rows
												 Where row.Field(Of Integer?)(Fields.Grid_Columns.InvoiceLineTypeID.ColumnName) = invoiceLineTypeID
												 Select row)
								If Not validRows.Any() Then
									'we have error data but there is no row in the grid for this data
									Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' Each unmatched row is listed as the ID column name and
									' value, then its error text from the first '*' onward.
									errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.InvoiceLineTypeID.ColumnName, invoiceLineTypeID, vbNewLine, (errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine) & ""))
								Else
									'We apply the errors to the existing row in the grid
									gridData.Rows(gridData.Rows.IndexOf(validRows(0))).ItemArray = errorRow.ItemArray
								End If
							Else
								'Always install unsaved rows back into the grid
								Dim newRow As DataRow = gridData.NewRow
								newRow.ItemArray = errorRow.ItemArray
								' Each unsaved row goes in at index 0, so their order is reversed.
								' Error rows A then B end up with B first and A second at the top.
								gridData.Rows.InsertAt(newRow, 0)
							End If
						Next
						If errorList.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errorList.ToArray())}")
						' The error button is shown only if at least one error row reached the
						' grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so it is
						' shown. 2 error rows with both unmatched gives 2 = 2, so it is denied.
						If .Grid.ErrorData.Rows.Count > errorList.Count Then
							' Real errors exist in the grid
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
						Else
							' No real errors exist in the grid
							Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
						End If
						' Marking the grid dirty makes the next tab refresh reload. By then
						' ErrorData has been cleared, so that reload shows the stored data only.
						.Grid.IsDirty = True
					Else
						Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
						.Grid.IsDirty = False
					End If

					' Clear the error data once it's been applied to the grid. This avoids inconsistent previous error row data situations whenever the grid is refreshed.
					.Grid.ErrorData = Nothing

					.Grid.RefreshGrid(gridData)

					.Grid.ControlPermissions.ApplyPermissionType()

				Catch sde As Common.Structures.ScreenDataException
					_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
				End Try
			End With

		End Sub

	End Class
End Namespace
