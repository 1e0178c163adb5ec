' Runs the editor screen for a repat asset action. It handles keyboard shortcuts and control
' changes, marks the data dirty, recomputes the save and cancel permissions and the fields that
' state makes required, and runs the save and cancel flow. All shared state lives in the
' Configuration given to the constructor, whose Fields, DataBinder, dialog and abort flag the
' handlers read and write. Changing the claim-ownership answer first re-derives the IsYes flag and
' clears or keeps the action text, then refreshes permissions and state. Most handlers route
' exceptions to SetAbortAndClose and show a critical error afterwards if the abort flag was set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Models
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace RepatAssetAction.Editor
	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Holds the State last built by RefreshState. It is not set until RefreshState first runs.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

#Region "Constructor"
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub
#End Region

#Region "Form Events"
		''' <summary>
		''' F7 and F8 move focus from the active control, passing False and True respectively. F12
		''' and F11 only highlight the buttons. Alt+S and Alt+C select the button and call its click
		''' handler with Nothing arguments, but only when that button is currently enabled.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F7 Then
						_cfg.SelectNextControl(.Screen.ActiveControl, False)
					ElseIf e.KeyCode = Keys.F8 Then
						_cfg.SelectNextControl(.Screen.ActiveControl, True)
					ElseIf e.KeyCode = Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.S Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
#End Region

#Region "Control Events"
		''' <summary>
		''' Looks up the owner client's name whenever ClientID has a value and clears the name when
		''' it does not.
		''' </summary>
		Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .ClientID.HasValue Then
						.OwnerClientName = APSV.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
					Else
						.OwnerClientName = Nothing
					End If
				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub ActionTextTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'now we can set dirty
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Other)
				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' When the selection is cleared, the action text is emptied and IsYes becomes False. The
		''' IsYes handler is called directly so that it runs after IsYes is updated, because its
		''' label, clearing and RefreshState all read the new flag. RefreshState therefore runs
		''' twice on this path.
		''' </summary>
		Public Sub ClaimOwnershipYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If Not .ClaimOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then
						.ActionTextTextBox.Value = Nothing
					End If

					If .ClaimOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then
						.ClaimOwnershipYNAnswer_IsYes = APSV.DataLayer.YNAnswer_YesNo.Get(.ClaimOwnershipYNAnswerIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Boolean)(YNAnswer_YesNo.Fields.ISYES, True)
					Else
						.ClaimOwnershipYNAnswer_IsYes = False
					End If
					' Must follow the IsYes assignment above, otherwise the handler would act on
					' the previous answer.
					ClaimOwnershipYNAnswer_IsYes_TextChanged(sender, e)
					'now we can set dirty
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Other)
					RefreshState()

				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub OwnerClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'now we can set dirty
					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Other)
				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' A nullable comparison with Nothing is not True, so an unset answer falls into the Else
		''' branch. For example, with IsYes Nothing the label loses its asterisk and the action text
		''' is cleared by the check at the end.
		''' </summary>
		Public Sub ClaimOwnershipYNAnswer_IsYes_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If .ClaimOwnershipYNAnswer_IsYes = True Then
						.ActionTextTextBox_Label.Caption = "Action Text: *"
					Else
						.ActionTextTextBox_Label.Caption = "Action Text: "
					End If

					If .ClaimOwnershipYNAnswer_IsYes = False Then
						.ActionTextTextBox.Value = Nothing
					End If

					If Not .ClaimOwnershipYNAnswer_IsYes.HasValue Then
						.ActionTextTextBox.Value = Nothing
					End If

					RefreshState()

				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
#End Region

#Region "Control Permissions"
		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			' A Static local keeps its value between calls on this instance.
			Static _isDirty As Boolean
			With _cfg.Fields
				Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim currentIsValid As Boolean = True

				If Not Main_IsValid() Then
					currentIsValid = False
				End If

				If currentIsDirty <> _isDirty Then
					_isDirty = currentIsDirty
				End If

				' Save is enabled only when the data is both dirty and valid. Any other
				' combination marks it Invalid.
				If currentIsDirty = True AndAlso currentIsValid <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invalid
				End If


				' The Cancel caption changes to "&Cancel" only while there are unsaved changes.
				' Either way, Cancel stays enabled.
				If currentIsDirty = False Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			End With
		End Sub

		''' <summary>
		''' The first check reduces to one case, because its right side requires IsYes to have a
		''' value. For example, IsYes True with empty action text is invalid, while IsYes Nothing
		''' passes that check. Both combo boxes must also have a selection.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If (.ClaimOwnershipYNAnswer_IsYes = True OrElse Not .ClaimOwnershipYNAnswer_IsYes.HasValue) AndAlso (.ActionTextTextBox.Value Is Nothing AndAlso .ClaimOwnershipYNAnswer_IsYes.HasValue) Then Return False
				If Not .ClaimOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then Return False
				If Not .OwnerClientIDComboBox.SelectedValue.HasValue Then Return False
			End With
			Return True
		End Function
#End Region

#Region "State Refresh"
		Protected Function GetState() As State
			With _cfg.Fields
				' The arguments are, in order: the record is new (no ID), the answer is exactly
				' False or no answer is selected, the record has an ID, and the screen was spawned
				' with a call value. ExactMatch is used so that a null answer does not count as
				' False.
				Return New State(Not .RepatAssetActionID.HasValue, (GeneralHelpers.ExactMatch(.ClaimOwnershipYNAnswer_IsYes, New Boolean?(False)) OrElse Not .ClaimOwnershipYNAnswerIDComboBox.SelectedValue.HasValue), .RepatAssetActionID.HasValue, _cfg.SpawnParameters.HasSpawnCallValue)
			End With
		End Function

		''' <summary>
		''' Resets the state permissions on the three controls before setting Required, so that a
		''' Required flag from the previous state does not linger. The permissions are applied only
		''' after all flags are set.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					.MainSaveButton.ControlPermissions.ResetState()
					.ActionTextTextBox.ControlPermissions.ResetState()
					.OwnerClientIDComboBox.ControlPermissions.ResetState()

					If _currentState.ClaimOwnershipYNAnswerID_IsYes Then
						.ActionTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Required
					End If
					If _currentState.HasSpawnCallValue Then
						.OwnerClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Required
					End If

					.ActionTextTextBox.ControlPermissions.ApplyPermissionType()
					.OwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch sdex As ScreenDataException
				_cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub
#End Region

#Region "Form Controls"
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim customMethodSuccess As Boolean = True
			Dim additionalSaveSuccess As Boolean = True

			' Nothing happens unless Save is enabled and the data binder's pre-save step returns
			' True.
			If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() = True Then

				Try
					_cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
					customMethodSuccess = _cfg.CustomMethodResult.Success
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					Exit Sub
				End Try


				' additionalSaveSuccess is never changed from True here, so success depends only
				' on the custom method result.
				If customMethodSuccess And additionalSaveSuccess Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					Else
						' Without close-on-save, the screen is re-initialised here unless
						' reset-on-save is set, because that case is handled just below. If both
						' close-on-save and reset-on-save are set, the dialog result is set to OK
						' and the screen is still refreshed.
						If Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If
				End If

				If customMethodSuccess And additionalSaveSuccess AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If

			End If
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields

				' The dialog result is set before closing so that the caller sees Cancel.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel

				_cfg.DialogForm.Close()
			End With
		End Sub
#End Region

		''' <summary>
		''' Enables both buttons at the runtime permission level. Whether Save is actually usable is
		''' still decided by the modal permission set in Main_RefreshControlPermissions.
		''' </summary>
		Friend Sub PostInitialise_Action()
			With _cfg.Fields
				.MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
				.MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
			End With
		End Sub

	End Class
End Namespace
