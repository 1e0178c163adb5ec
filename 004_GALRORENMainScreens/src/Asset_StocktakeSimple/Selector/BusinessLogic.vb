Imports RalnoRo.WinForms.Controls.Grids

Namespace Asset_StocktakeSimple.Selector
	Public Class BusinessLogic

#Region "Properties"

		Private ReadOnly _cfg As Configuration

#End Region

		''' <summary>
		''' Initializes a new instance of the <see cref="BusinessLogic" /> class.
		''' </summary>
		''' <param name="config">The configuration instance for the screen.</param>
		Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Handles the search box being validated or the Enter key being pressed in it
		''' </summary>
		Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Validated and Enter both route here, so the text check keeps one edit from
					' searching twice. ResetPrevText makes the same text count as unchanged next
					' time.
					If .SearchTextBox.HasTextChanged Then
						' The preselected asset is dropped so the new search goes by text alone.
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
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Handles a button click in the grid
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Try
				With _cfg.Fields
					Select Case buttonName
						Case "GRID_SELECTBUTTON"
							' Both values are stored before DialogResult is set, because setting
							' it closes the modal dialog.
							.AssetID = row.Value(Fields.Grid_Columns.AssetID)
							.AssetSerialNo = row.Value(Fields.Grid_Columns.AssetSerialNo)
							_cfg.DialogForm.DialogResult = DialogResult.OK
					End Select
				End With
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Clear returns OK with both values empty, so the caller can tell a cleared choice from
		''' Cancel.
		''' </summary>
		Public Sub ClearButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				.AssetID = Nothing
				.AssetSerialNo = Nothing
				_cfg.DialogForm.DialogResult = DialogResult.OK
			End With
		End Sub

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			_cfg.DialogForm.DialogResult = DialogResult.OK
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
		End Sub

		''' <summary>
		''' Handles the row double click event of the grid
		''' </summary>
		''' <param name="sender">The source of the event.</param>
		''' <param name="row">The grid row that was double clicked.</param>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			With _cfg.Fields
				' Double-click selects only when the select button itself would be usable, so it
				' cannot get round that button's permissions.
				If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
				 (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Limited AndAlso
				  Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
					Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
				End If
			End With
		End Sub

		''' <summary>
		''' Keydown event of the screen to handle shortcut keys for this screen.
		''' </summary>
		''' <param name="e">KeyEventArgs includes the KeyData for the key pressed.</param>
		Public Sub KeyDown(e As KeyEventArgs)
			With _cfg
				' F4 maps to Clear and F11 to Cancel. Other keys are ignored here.
				If e.KeyCode = Keys.F4 Then
					.Fields.MainClearButton.Highlight()
				ElseIf e.KeyCode = Keys.F11 Then
					.Fields.MainCancelButton.Highlight()
				End If
			End With
		End Sub
	End Class
End Namespace
