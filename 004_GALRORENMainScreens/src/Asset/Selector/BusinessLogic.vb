' Handles user actions on an asset-picking dialog. Editing the search text reloads the grid, and
' choosing a grid row records that asset's ID and full name; the clear, cancel and save paths set
' the dialog result that closes the dialog. All handlers share the Fields held by the
' Configuration. The search and select handlers send any failure through SetAbortAndClose, then
' raise a critical screen error in Finally once the abort flag is set.
Imports RalnoRo

Namespace Asset.Selector
Public Class BusinessLogic
	Private ReadOnly _cfg As Configuration

	Sub New(config As Configuration)
		_cfg = config
	End Sub

	Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				' Only a changed search text reloads. AssetID is cleared first so Refresh_Grid
				' searches by text rather than by the earlier pick. ResetPrevText afterwards means
				' a repeat with the same text does nothing.
				If .SearchTextBox.HasTextChanged Then
					.AssetID = Nothing
					_cfg.DataBinder.Refresh_Grid()
					.SearchTextBox.ResetPrevText()
				End If
			End With

		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
		Try
			With _cfg.Fields
				If buttonName = "GRID_SELECTBUTTON" Then
					' The chosen row's ID and full name are copied into Fields before the OK
					' result, so the caller can read them after the dialog closes.
					.AssetID = row.Value(Fields.Grid_Columns.AssetID)
					.AssetFullName = row.Value(Fields.Grid_Columns.AssetFullName)
					_cfg.DialogForm.DialogResult = DialogResult.OK
				End If
			End With

		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Clear also returns OK, but with both values Nothing. Cancel returns Cancel and leaves Fields
	''' as they were.
	''' </summary>
	Public Sub ClearButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			.AssetID = Nothing
			.AssetFullName = Nothing
			_cfg.DialogForm.DialogResult = DialogResult.OK
		End With
	End Sub

	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		_cfg.DialogForm.DialogResult = DialogResult.OK
	End Sub

	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		_cfg.DialogForm.DialogResult = DialogResult.Cancel
	End Sub

	Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			' A double-click acts as the select button only when that button would be usable. That
			' means it is enabled for all, or it is enabled for modal-with-data-action while it is
			' neither a data action nor under modal permissions.
			If .Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EnabledForAll _
				 OrElse ((.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.EnabledForModalWithDataAction _
				 AndAlso Not .Grid_Columns.SelectButton.IsDataAction) AndAlso Not .Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
				Me.Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
			End If
		End With
	End Sub

	''' <summary>
	''' F4 and F11 highlight the clear and cancel buttons; any other key is ignored.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		With _cfg
			If e.KeyCode = Keys.F4 Then
				.Fields.MainClearButton.Highlight()
			ElseIf e.KeyCode = Keys.F11 Then
				.Fields.MainCancelButton.Highlight()
			End If
		End With
	End Sub

End Class
End Namespace
