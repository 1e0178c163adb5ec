' Drives the editor dialog for one client invoice debit line: keyboard shortcuts, change tracking,
' validation, state-driven field permissions, and the save and cancel actions. Every handler sends
' exceptions to _cfg.SetAbortAndClose, and its Finally block hands the screen to
' MainForm.ScreenCriticalError once that abort flag is set. Edits mark the DataBinder dirty and
' call Main_RefreshControlPermissions, which enables Save only when the data is dirty and
' Main_IsValid passes. RefreshState rebuilds a State from the loaded fields and reapplies
' permissions. Saving runs PreSave and Save, then closes, reloads or resets the dialog, and
' PostSave recalculates the parent invoice's totals.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers

Namespace ClientInvoiceDebitLine.Editor

	Public Class BusinessLogic

#Region "Variables"


		''' <summary>
		''' Shared screen configuration that gives access to the fields, data binder, dialog form,
		''' spawn parameters and abort, close and reset flags.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Holds the State from the most recent RefreshState call.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property
		Private _currentState As State

#End Region


		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Only the first matching shortcut runs, because each branch ends with Exit Sub.
		''' </summary>
		Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					' F7 and F8 pass False and True to SelectNextControl so focus moves in
					' opposite directions from the active control.
					If e.KeyCode = Keys.F7 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
					If e.KeyCode = Keys.F8 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub
					' F12 and F11 only highlight their buttons, while Alt+S and Alt+C act at once.
					If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight() : Exit Sub
					' Alt+S saves only when the Save button's current permission is Edit, so a
					' disabled Save cannot be reached by the shortcut.
					If e.Alt And e.KeyCode = Keys.S Then If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then _cfg.Fields.MainSaveButton.Select() : .BusinessLogic.MainSaveButton_Click(Nothing, Nothing) : Exit Sub
					If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
					If e.Alt And e.KeyCode = Keys.C Then If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then _cfg.Fields.MainCancelButton.Select() : .BusinessLogic.CancelButton_Click(Nothing, Nothing) : Exit Sub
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
		''' IsManual is kept in step with the selected invoice because GetState reads it to decide
		''' whether the line can be edited.
		''' </summary>
		Public Sub ClientInvoiceID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If .ClientInvoiceID.HasValue Then
						.IsManual = APSV.DataLayer.ClientInvoice.Get(.ClientInvoiceID).GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoice.Fields.IsManual, True)
					Else
						' With no invoice selected, IsManual falls back to False.
						.IsManual = False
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


		Public Sub DebitCreditInvoiceLineTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try

				With _cfg.Fields
					' Any edit marks the data dirty before permissions are refreshed, so the Save
					' button can become enabled.
					_cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(Nothing)
				End With


			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub DescriptionTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(Nothing)
				End With


			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub ItemPriceTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(Nothing)
				End With


			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub ItemQtyTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try

				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Me.Main_RefreshControlPermissions(Nothing)
				End With


			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Dim fields = _cfg.Fields
			' Keeps its value across calls and across instances because it is declared Static.
			Static wasDirty As Boolean
			Dim isDirty = _cfg.DataBinder.IsDirty
			Dim isvalid As Boolean = True
			If Me.Main_IsValid() = False Then isvalid = False
			If isDirty <> wasDirty Then wasDirty = isDirty
			' Save is enabled only for dirty, valid data. For example, a clean form disables Save
			' even when every field is filled in.
			If isDirty AndAlso isvalid Then
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
			Else
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
			End If
			If Not isDirty Then
				fields.MainCancelButton.ResetCaption()
			Else
				' When the data is dirty, the caption becomes "&Cancel", whose ampersand gives the
				' Alt+C mnemonic. When it is clean, the button's default caption is restored.
				fields.MainCancelButton.Caption = "&Cancel"
			End If
			' Cancel stays usable whether or not the data is dirty or valid.
			fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
		End Sub


		''' <summary>
		''' Requires an invoice, a selected line type, and non-Nothing description, price and
		''' quantity values. For example, a chosen invoice and type with no description gives False.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If Not .ClientInvoiceID.HasValue Then Return False
				If Not .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue.HasValue Then Return False
				If .DescriptionTextBox.Value Is Nothing Then Return False
				If .ItemPriceTextBox.Value Is Nothing Then Return False
				If .ItemQtyTextBox.Value Is Nothing Then Return False
			End With
			Return True
		End Function


		Protected Function GetState() As State
			Dim fields = _cfg.Fields
			' The first flag is True for a line with no ID yet and the second for an existing
			' line. The third is True only when ExactMatch finds both IsFutureVersion and IsManual
			' equal to False.
			Return New State(
				(Not fields.ClientInvoiceDebitLineID.HasValue),
				(fields.ClientInvoiceDebitLineID.HasValue),
				GeneralHelpers.ExactMatch(fields.IsFutureVersion, False) AndAlso GeneralHelpers.ExactMatch(fields.IsManual, False)
			)
		End Function


		Public Sub RefreshState()
			Try

				With _cfg.Fields
					_currentState = GetState()
					' Each control's state permission is reset first so that a value set by an
					' earlier state does not carry over when the condition is now False.
					.MainSaveButton.ControlPermissions.ResetState()
					.DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.ResetState()
					.DescriptionTextBox.ControlPermissions.ResetState()
					.ItemPriceTextBox.ControlPermissions.ResetState()
					.ItemQtyTextBox.ControlPermissions.ResetState()
					' The same condition gives permission value 2 to all four input controls and
					' to the Save button.
					If _currentState.IsNotFutureVersionAndIsNotManual Then .DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.StatePermissionType = CType(2, PermissionType)
					If _currentState.IsNotFutureVersionAndIsNotManual Then .DescriptionTextBox.ControlPermissions.StatePermissionType = CType(2, PermissionType)
					If _currentState.IsNotFutureVersionAndIsNotManual Then .ItemPriceTextBox.ControlPermissions.StatePermissionType = CType(2, PermissionType)
					If _currentState.IsNotFutureVersionAndIsNotManual Then .ItemQtyTextBox.ControlPermissions.StatePermissionType = CType(2, PermissionType)
					If _currentState.IsNotFutureVersionAndIsNotManual Then .MainSaveButton.ControlPermissions.StatePermissionType = CType(2, PermissionType)
					' Applying comes last, after each state permission has been reset and possibly
					' set.
					.DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.DescriptionTextBox.ControlPermissions.ApplyPermissionType()
					.ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
					.ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With


			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub



#Region "Button Actions"

		Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim closeOnSave As Boolean = True
			Dim postSaveProcOK As Boolean
			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
					' Nothing is saved unless Main_PreSave returns True.
					If Me._cfg.DataBinder.Main_PreSave Then
						Dim saveOK = Me._cfg.DataBinder.Main_Save()
						If saveOK Then postSaveProcOK = True
						If saveOK And closeOnSave Then
							' Close-on-save ends the dialog with OK. Otherwise, unless
							' reset-on-save is set, the editor reinitialises with the saved line's
							' ID in its spawn parameters and refreshes.
							If (_cfg.IsCloseOnSave) Then
								_cfg.DialogForm.DialogResult = DialogResult.OK
							ElseIf Not (_cfg.IsResetOnSave) Then
								Me._cfg.IsInitialised = False
								Me._cfg.SpawnParameters.ClientInvoiceDebitLineID = .ClientInvoiceDebitLineID
								_cfg.Refresh()
							End If
						End If
						' PostSave runs after the close or reload branch and before any
						' reset-on-save refresh.
						If postSaveProcOK Then
							_cfg.BusinessLogic.PostSave()
						End If
						' Reset-on-save clears the initialised flag and refreshes only after the
						' invoice totals have been recalculated.
						If saveOK And closeOnSave AndAlso _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
			End With
		End Sub


		Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' Sets the Cancel result before closing so that the caller sees the dialog as
				' cancelled.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub


		Friend Function PostSave() As Boolean
			Dim result As Common.DAL.Framework.ProcResult
			Dim fields = _cfg.Fields
			Dim postSaveProcOK = True

			' Recalculates totals for the parent invoice, so a debit line change is reflected in
			' the invoice.
			result = APSV.DataLayer.ClientInvoice_CalcTotals.Execute(fields.ClientInvoiceID, False, False, Nothing, Nothing, Nothing)
			If result.Success = False Then
				postSaveProcOK = False
				' Every failure shows the user its message, but only failures that are not
				' validation errors are also logged.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
			End If
			Return postSaveProcOK

		End Function

#End Region



	End Class '/ BusinessLogic

End Namespace
