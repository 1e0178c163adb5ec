' Handles the user-options dialog's interaction: keyboard shortcuts, field changes, save and
' cancel. All state is reached through the shared Configuration, which owns the fields, data
' binder and dialog form. A field edit marks the data binder dirty and recomputes the save and
' cancel buttons. Saving runs pre-save validation, then save, then applies the chosen options to
' application-wide settings. Each event handler sends failures to SetAbortAndClose and reports a
' critical error in its Finally block once the abort flag is set.
Imports RalnoRo.WinForms.Constants
Imports Telerik.WinControls.UI
Imports GALROREN.Common.Structures

Imports RalnoRo.WinForms.Settings
Namespace DBUser_Options.Editor
Public Class BusinessLogic
	''' <summary>
	''' Shared screen configuration; every handler reads fields, binder and dialog through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration
    Private _currentState As State
    Private _IsDirty As Boolean
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property
	Public Sub New(ByVal config As Configuration)
		_cfg = config

	End Sub
	''' <summary>
	''' Only the first matching key is handled, because each branch returns. Alt+S and Alt+C act
	''' only when the button's current permission is Full, so a disabled save button cannot be
	''' triggered from the keyboard.
	''' </summary>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			With _cfg

				' F7 moves focus backward and F8 moves it forward, both through
				' Configuration.SelectNextControl, which wraps at the ends.
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Return

				End If

				If e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Return

				End If


				If e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
					Return


				End If

				If e.Alt And e.KeyCode = Keys.S Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					Return

				End If

				If e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
					Return


				End If

				If e.Alt And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Return

				End If

			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try


	End Sub
    Public Sub DefaultLocationIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

			' Any change of value counts as an edit, so the refresh below turns the save button
			' on.
			_cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChange)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

        Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

    End Sub
    Public Sub IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

			_cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChange)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

        Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

    End Sub
    Public Sub IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields

			_cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.FieldChange)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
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
    ''' The save button's modal permission becomes Full when the binder is dirty and Disabled when
    ''' it is clean. The cancel caption shows "&amp;Cancel" only while there are unsaved changes.
    ''' This only sets the modal permission; RefreshState applies it.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
		With _cfg.Fields

			Dim newIsDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim isDataBindingCheck As Boolean = True
			If newIsDirty <> _IsDirty Then
				_IsDirty = newIsDirty
			End If
			If newIsDirty AndAlso isDataBindingCheck Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

			End If

			If Not newIsDirty Then
				.MainCancelButton.ResetCaption()

			Else
                .MainCancelButton.Caption = "&Cancel"

            End If


            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full

		End With

    End Sub
    'Run After Refresh. Sets Default State so Refreshing Validates Modal Permissions on All Controls
    Protected Function GetState() As State
		' Exactly one flag is true: Add when no DBUserID is loaded, Edit when one is.
		With _cfg.Fields

			Return New State(
				Not .DBUserID.HasValue,
				.DBUserID.HasValue
				)

		End With

    End Function

    ''' <summary>
    ''' Run after Main_RefreshControlPermissions, as Configuration.Refresh does, so the modal
    ''' permission chosen there is the one reset and applied to the save button.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

			_currentState = GetState()

        .MainSaveButton.ControlPermissions.ResetState()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()

		End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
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
    ''' isCloseOnSave is fixed at True here, so each branch depends on saveResult and the
    ''' Configuration flags. With the default IsCloseOnSave=True and a successful save, DialogResult
    ''' becomes OK and post-save still runs afterwards.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim saveResult As Boolean = True
		Dim isCloseOnSave As Boolean = True


		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then

				Dim isPreSaveValid As Boolean = _cfg.DataBinder.Main_PreSave
				' A failed pre-save check stops the whole sequence, and no post-save action runs.
				If isPreSaveValid Then
					saveResult = _cfg.DataBinder.Main_Save
					If saveResult And isCloseOnSave Then
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

						ElseIf Not _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False	' reset that the screen has been initialised
							' The saved user ID is carried into the spawn parameters so that the
							' refresh reloads the same record.
							_cfg.SpawnParameters.DBUserID = .DBUserID

							_cfg.Refresh()

						End If
					End If
					' This runs after every save attempt, successful or not.
					_cfg.BusinessLogic.Main_PostSave_Action(saveResult)
					If saveResult And isCloseOnSave Then

						If _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If

				End If

			End If
		End With


    End Sub
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		With _cfg.Fields
			' The result is set before closing so the caller sees Cancel.
			_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel

			_cfg.DialogForm.Close()

		End With

    End Sub
	''' <summary>
	''' Returns True regardless of isTabSuccess.
	''' </summary>
	Friend Function Main_PostSave_Action(ByVal isTabSuccess As Boolean) As Boolean
		With _cfg.Fields
			' The left menu is expanded when auto-collapse is switched off, so the change shows
			' immediately.
			If Not .IsAutoCollapseLeftMenuCheckBox.IsChecked Then
				MainForm.ExpandLeftMenu()

			End If

			WFSV.IsAutoCollapseLeftMenu = .IsAutoCollapseLeftMenuCheckBox.IsChecked
			WFSV.IsAutoCollapseFilterPanel = .IsAutoCollapseFilterPanelCheckBox.IsChecked
			Common.Helpers.FilterAutoPopulateHelper.LocationID = .DefaultLocationIDComboBox.SelectedValue
			Return True
		End With

    End Function



End Class
End Namespace
