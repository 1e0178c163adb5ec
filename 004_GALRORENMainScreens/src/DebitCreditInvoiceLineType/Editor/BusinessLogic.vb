' Drives an editor dialog for debit/credit invoice line types. It handles keyboard shortcuts,
' marks the data binder dirty when a field changes, and works out which controls are enabled.
' Field-change handlers set IsDirty and then call Main_RefreshControlPermissions, which enables
' Save only when Main_IsValid passes. A change of invoice type also runs RefreshState, which
' rebuilds State through GetState and applies the state-driven permissions. The keyboard,
' field-change and RefreshState handlers send exceptions to SetAbortAndClose, and their Finally
' blocks escalate through ScreenCriticalError.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.DAL.Silos

Namespace DebitCreditInvoiceLineType.Editor
	Public Class BusinessLogic
		''' <summary>
		''' Screen configuration shared with the form, giving access to Fields, DataBinder, the
		''' dialog and the save/close flags.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Rebuilt only by RefreshState, so it can be stale until RefreshState has run after a
		''' change to the record ID or the invoice type.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
		
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub


		''' <summary>
		''' F7 and F8 move focus, passing False and True to SelectNextControl. F12 and F11 only
		''' highlight the buttons. Alt+S and Alt+C act only when the target button is currently
		''' Editable, so a shortcut cannot fire a disabled button.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()

					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()

					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If
				End With
			Catch dEx As ScreenDataException
				_cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage, , , )
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , , )
			Finally
				' Runs after either catch block, so any handled failure that set the abort flag
				' ends in the critical-error path.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Both branches clear the checkbox, so any change of invoice type unticks it. RefreshState
		''' then decides whether the checkbox is enabled for the new type.
		''' </summary>
		Public Sub InvoiceTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If Not .InvoiceTypeIDComboBox.SelectedValue.HasValue Then .IsNCRRefReqCheckBox.IsChecked = False

					If .InvoiceTypeIDComboBox.SelectedValue.HasValue Then .IsNCRRefReqCheckBox.IsChecked = False

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
					RefreshState()
				End With
			Catch dEx As ScreenDataException
				_cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage, , , )
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , , )
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub IsNCRRefReqCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch dEx As ScreenDataException
				_cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage, , , )
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , , )
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub LineTypeNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch dEx As ScreenDataException
				_cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage, , , )
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , , )
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub NominalCodeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(Nothing)
				End With
			Catch dEx As ScreenDataException
				_cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage, , , )
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , , )
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		

		''' <summary>
		''' Sets modal permissions, which are kept apart from the state permissions set in
		''' RefreshState. Save becomes Editable only when the binder is dirty and Main_IsValid
		''' passes. For example, if the name is typed before an invoice type is chosen, Save stays
		''' Disabled. Cancel is always Editable.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			Static _currentIsDirtyState As Boolean
			Dim thisIsDirtyState As Boolean = _cfg.DataBinder.IsDirty
			Dim _isValid As Boolean = True

			With _cfg.Fields
				If Not Main_IsValid() Then _isValid = False

				If _currentIsDirtyState <> thisIsDirtyState Then _currentIsDirtyState = thisIsDirtyState

				If thisIsDirtyState AndAlso _isValid <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' A clean form returns Cancel to its default caption. A dirty one shows "&Cancel",
				' whose ampersand gives the Alt+C accelerator.
				If Not thisIsDirtyState Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If

				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
			End With
		End Sub

		''' <summary>
		''' Checks only that an invoice type is selected and that the name value is not Nothing. The
		''' nominal code is not required.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If Not .InvoiceTypeIDComboBox.SelectedValue.HasValue Then
					Return False
				ElseIf .LineTypeNameTextBox.Value Is Nothing Then
					Return False
				Else
					Return True
				End If
			End With
		End Function

		Protected Function GetState() As State
			With _cfg.Fields
				' The first argument is true for a new record with no ID, and the second is true
				' for an existing one. The third is true when no invoice type is chosen or the
				' chosen row's ISCREDIT is False. For example, choosing a credit type makes
				' ExactMatch(True, False) false, so the third argument is False.
				Return New State(Not .DebitCreditInvoiceLineTypeID.HasValue, .DebitCreditInvoiceLineTypeID.HasValue, Not .InvoiceTypeIDComboBox.SelectedValue.HasValue OrElse ExactMatch(.InvoiceTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(InvoiceType.Fields.ISCREDIT), False))
			End With
		End Function

		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' Clearing earlier state permissions first stops a restriction from a previous
					' state staying on a control once its condition no longer holds.
					.MainSaveButton.ControlPermissions.ResetState()
					.InvoiceTypeIDComboBox.ControlPermissions.ResetState()
					.IsNCRRefReqCheckBox.ControlPermissions.ResetState()

					' An existing record cannot change its invoice type.
					If _currentState.Edit Then .InvoiceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

					If _currentState.InvoiceTypeID_IsNotCredit Then .IsNCRRefReqCheckBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

					' The permissions set above take effect on the controls only when
					' ApplyPermissionType is called.
					.InvoiceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.IsNCRRefReqCheckBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch dEx As ScreenDataException
				_cfg.SetAbortAndClose(dEx, dEx.Message, dEx.ParameterText, dEx.UserErrorMessage, , , )
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , , )
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Repeats the Editable check, so a direct call cannot save while Save is disabled. PreSave
		''' must succeed before Save runs.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim _continue As Boolean = True
			Dim _saved As Boolean

			With _cfg.Fields
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
					If _cfg.DataBinder.Main_PreSave() Then
						_saved = _cfg.DataBinder.Main_Save()

						If _saved And _continue Then
							' IsCloseOnSave sets the dialog result to OK. Otherwise, unless
							' IsResetOnSave is set, the screen reinitialises with the saved
							' record's ID, so it reopens on that record.
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = DialogResult.OK
							ElseIf Not _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.DebitCreditInvoiceLineTypeID = .DebitCreditInvoiceLineTypeID
								_cfg.Refresh()
							End If
						End If

						' A reset refresh clears IsInitialised without setting an ID in the spawn
						' parameters.
						If _saved And _continue AndAlso _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Closes with a Cancel result straight away, with no prompt about unsaved changes.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel

				_cfg.DialogForm.Close()
			End With
		End Sub

	End Class
End Namespace
