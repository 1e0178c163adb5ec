' Drives an editor screen whose handlers all work through the shared Configuration, reaching its
' fields, data binder, dialog form and custom methods through it. Field change handlers mark the
' binder dirty and then recompute Save and Cancel permissions. KeyDown maps keys to focus moves
' and to the Save and Cancel handlers. Most public handlers record any exception with
' SetAbortAndClose, then in Finally call MainForm.ScreenCriticalError when the abort flag is set.
' MainSaveButton_Click and CancelButton_Click have no such wrapper, so their exceptions reach the
' caller, which is KeyDown when called from a shortcut.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers

Namespace ServiceContract.Editor
	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Assigned only in RefreshState from GetState and exposed read-only through CurrentState.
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
		''' Checks for standard form keyboard shortcuts
		''' </summary>
		''' <param name="e">The KeyEventArgs parameter from the Form object's KeyDown event</param>
		''' <remarks></remarks>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

			Try

				With _cfg

					' Keys not matched here leave through Case Else. Exit Sub inside the Try still
					' runs the Finally block.
					Select Case e.KeyCode
						Case Windows.Forms.Keys.F7
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) 'Previous Control

						Case Windows.Forms.Keys.F8
							_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) 'Next Control

						Case Windows.Forms.Keys.F12
							' F12 only highlights the button and does not save; Alt+S is the
							' shortcut that saves.
							_cfg.Fields.MainSaveButton.Highlight()
							Exit Sub

						Case Windows.Forms.Keys.S
							' The save handler is invoked only when the button's current
							' permission is Enabled, with Nothing for sender and args.
							' MainSaveButton_Click repeats the same permission check.
							If e.Alt Then
								If CType(.Fields.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
									.Fields.MainSaveButton.Select()
									.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
								End If
							End If

						Case Windows.Forms.Keys.F11
							_cfg.Fields.MainCancelButton.Highlight()
							Exit Sub

						Case Windows.Forms.Keys.C
							' Alt+C runs the cancel handler, which closes the dialog with a Cancel
							' result.
							If e.Alt Then
								If CType(.Fields.MainCancelButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
									.Fields.MainCancelButton.Select()
									.BusinessLogic.CancelButton_Click(Nothing, Nothing)
								End If
							End If

						Case Else
							Exit Sub
					End Select
				End With

			Catch ex As ScreenDataException

				' ScreenDataException passes its parameter text and user-facing message along so
				' the abort can report them.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				' Runs after either catch, so any failure that set the abort flag ends in the
				' critical-error path.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		Public Sub AssetTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With _cfg.Fields

					' The dirty flag must be set before the refresh, because
					' Main_RefreshControlPermissions reads IsDirty to decide whether Save is
					' enabled.
					_cfg.DataBinder.IsDirty = True

					'Refresh the permissions status and save button permissions in case control is AutoPost enabled 
					Main_RefreshControlPermissions(UserInteractionType.AutoPost)
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True

					'Refresh the permissions status and save button permissions in case control is AutoPost enabled 
					Main_RefreshControlPermissions(UserInteractionType.AutoPost)
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		Public Sub ServiceContractNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True

					'Refresh the permissions status and save button permissions in case control is AutoPost enabled 
					Main_RefreshControlPermissions(UserInteractionType.AutoPost)
				End With

			Catch ex As ScreenDataException

				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception

				_cfg.SetAbortAndClose(ex)

			Finally

				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		Public Sub ServiceTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try

				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True

					'Refresh the permissions status and save button permissions in case control is AutoPost enabled 
					Main_RefreshControlPermissions(UserInteractionType.AutoPost)
				End With

				' The custom method runs after the permission refresh. A result flagged as a
				' screen data exception is rethrown so the catch below aborts the screen, while a
				' plain message is only shown in an OK box.
				_cfg.CustomMethodResult = _cfg.CustomMethods.ServiceTypeIDComboBox_SelectedValueChanged(sender, e)

				If _cfg.CustomMethodResult.IsScreenDataException Then
					Throw New ScreenDataException(_cfg.CustomMethodResult)
				ElseIf _cfg.CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End If


			Catch ex As ScreenDataException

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
		''' Refreshes screen control states
		''' </summary>
		''' <param name="userInteractionType">This parameter is used to indicate whether posting changes to the database layer is required</param>
		''' <param name="gridName">The optional grid name parameter should be supplied for screen grids since grids don't support a data binding model at this time</param>
		''' <remarks></remarks>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			' Save is Enabled only when the binder is dirty and Main_IsValid passes; otherwise it
			' is Read_Only. For example, if the data is dirty but ClientIDComboBox has no
			' selection, Save becomes Read_Only. Cancel stays Enabled in every case. Its caption
			' is "&Cancel" while there are unsaved changes and is reset otherwise.
			With _cfg.Fields

				Dim isDataDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				Static isLastDataDirty As Boolean

				If Not Main_IsValid() Then
					isValid = False
				End If

				If isDataDirty <> isLastDataDirty Then
					isLastDataDirty = isDataDirty
				End If

				'Enable / Disable MainSaveButton according to the screens isdatadirty and isvalid status
				If isDataDirty AndAlso isValid Then
					CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
				Else
					CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read_Only
				End If

				If isDataDirty = False Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If

				CType(.MainCancelButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

			End With
		End Sub

		''' <summary>
		''' Checks the four required fields in order and returns False at the first one whose value
		''' is Nothing. It returns True only when all four are set.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields

				'Valid the main data entity
				If .AssetTypeIDComboBox.SelectedValue Is Nothing Then
					Return False
				End If

				'Valid the main data entity
				If .ClientIDComboBox.SelectedValue Is Nothing Then
					Return False
				End If

				'Valid the main data entity
				If .ServiceContractNameTextBox.Value Is Nothing Then
					Return False
				End If

				'Valid the main data entity
				If .ServiceTypeIDComboBox.SelectedValue Is Nothing Then
					Return False
				End If

			End With

			Return True

		End Function

		Protected Function GetState() As State
			With _cfg.Fields
				' The first argument is True when ServiceContractID is Nothing and the second when
				' it is set, so exactly one of them is True.
				Return New State(.ServiceContractID Is Nothing, .ServiceContractID IsNot Nothing)
			End With
		End Function

		Public Sub RefreshState()
			Try

				With _cfg.Fields

					_currentState = GetState()

					'Refresh whether the control is enabled
					With CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions
						' Resetting and then reapplying the save button's permissions makes it
						' reflect its base permission state again after the state change.
						.ResetState()
						.ApplyPermissionType()
					End With

				End With

			Catch ex As ScreenDataException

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
		''' isLoadRequired is fixed at True, so the post-save branches depend only on whether
		''' Main_Save returned True.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim isLoadRequired As Boolean = True

			' This guard means a click or the Alt+S shortcut does nothing unless the button is
			' currently Enabled.
			If CType(_cfg.Fields.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Enabled Then
				Exit Sub
			End If

			' Main_Save is attempted only when Main_PreSave returns True; otherwise the click does
			' nothing more.
			If _cfg.DataBinder.Main_PreSave() Then

				Dim res As Boolean = _cfg.DataBinder.Main_Save()

				If res = True And isLoadRequired = True Then
					' Trace of the branches: with IsCloseOnSave False and IsResetOnSave False, the
					' ElseIf re-initialises the screen. With IsResetOnSave True, the block below
					' re-initialises it instead. With both flags True, DialogResult is set to OK
					' and the screen is also re-initialised.
					If _cfg.IsCloseOnSave Then
						'Close the screen 
						CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
					ElseIf _cfg.IsResetOnSave = False Then
						_cfg.IsInitialised = False
						_cfg.Refresh()
					End If
				End If

				If res = True And isLoadRequired = True AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If

			End If

		End Sub

		Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' DialogResult is set before Close so the caller that opened the dialog sees
				' Cancel.
				CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
				CType(_cfg.DialogForm, Form).Close()
			End With
		End Sub

	End Class
End Namespace
