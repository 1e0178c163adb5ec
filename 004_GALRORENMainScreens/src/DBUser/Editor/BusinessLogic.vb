' Drives the user-record editor dialog. Field handlers mark the data binder dirty and recompute
' which of the save, cancel and delete buttons are enabled. RefreshState applies record-dependent
' read-only and disabled rules to a few controls. All shared state is in the Configuration given
' to the constructor, which holds the fields, data binder, dialog form, custom-method hooks and
' abort flag. Saving runs in a fixed order: permission check, binder pre-save, email-change
' confirmation, binder save, dialog result, post-save messages, then reload. Most handlers send
' exceptions to SetAbortAndClose, and their Finally blocks then hand the screen to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Structures

Namespace DBUser.Editor
    ''' <summary>
    ''' Keeps no screen data of its own apart from the last State snapshot; every read and write of
    ''' fields, binder and dialog goes through _cfg.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Replaced only inside RefreshState, so between calls it can lag behind the current field
        ''' values.
        ''' </summary>
        Private _currentState As State

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Gives Friend read access to the snapshot taken at the last RefreshState, not a fresh
        ''' one.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get

        End Property

        ''' <summary>
        ''' The configuration is kept for the life of this object, and every handler below depends
        ''' on it.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Control Events"

#Region " Main Tab "


        ''' <summary>
        ''' Signature selection is left entirely to the custom-method hook. Its result is stored on
        ''' _cfg.CustomMethodResult, and any user message it carries is shown in an OK box.
        ''' Exceptions from the hook are only logged, not sent to the abort path, so the screen
        ''' stays open.
        ''' </summary>
        Public Sub Main_SelectSignatureImageButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try

                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_SelectSignatureImageButton_Click(sender, e)

                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                Catch ex As Exception

                    MainForm.LogCustomMethodException(ex, "Main_SelectSignatureImageButton_Click")

                End Try

            End With

        End Sub

        ''' <summary>
        ''' Same hook pattern as selection. Any dirty-marking or permission refresh after clearing
        ''' comes through SignatureImagePictureBox_ImageChanged, not from this method.
        ''' </summary>
        Public Sub Main_ClearSignatureImageButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try

                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ClearSignatureImageButton_Click(sender, e)

                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                Catch ex As Exception

                    MainForm.LogCustomMethodException(ex, "Main_ClearSignatureImageButton_Click")

                End Try

            End With

        End Sub

#Region "Keystrokes"

        ''' <summary>
        ''' F7 and F8 move focus backwards and forwards from the active control. F12 and F11 only
        ''' highlight the save and cancel buttons, while Alt+S and Alt+C run them, and only when the
        ''' button's current permission is Enabled. The ElseIf chain handles at most one action per
        ''' key event.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg

                Try

                    If (e.KeyCode = Keys.F7) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf (e.KeyCode = Keys.F8) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf (e.KeyCode = Keys.F12) Then
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf (e.Alt And (e.KeyCode = Keys.S)) Then
                        'Main Save Button
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            _cfg.Fields.MainSaveButton.Select()
                            ' Sender and e are passed as Nothing; MainSaveButton_Click reads
                            ' neither and checks the permission again itself.
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf (e.KeyCode = Keys.F11) Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf (e.Alt And (e.KeyCode = Keys.C)) Then
                        'Main Cancel Button
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            _cfg.Fields.MainCancelButton.Select()
                            ' CancelButton_Click ignores its arguments and closes the dialog with
                            ' a Cancel result.
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If


                Catch ex As ScreenDataException

                    ' A ScreenDataException passes on its parameter text and user-facing message;
                    ' any other exception is recorded by the single-argument overload.
                    .SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception

                    .SetAbortAndClose(ex)

                Finally

                    ' Runs after either catch as well as on success, so a set abort flag always
                    ' reaches the critical-error handler.
                    If .IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

                End Try
            End With

        End Sub

#End Region

        ''' <summary>
        ''' Pattern shared by the simple field handlers that follow: any change sets the dirty flag
        ''' before recomputing button permissions. Main_RefreshControlPermissions reads that flag,
        ''' so reversing the two steps would leave Save one change behind.
        ''' </summary>
        Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Main_IsValid requires a default location only while IsWindowsUser is set, so this change
        ''' can enable Save only for Windows users.
        ''' </summary>
        Public Sub DefaultLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Display name is a required value in Main_IsValid; while its Value is Nothing, Save stays
        ''' disabled.
        ''' </summary>
        Public Sub DisplayNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Email is required, and on an existing web user a change from PrevEmailAddress also
        ''' triggers the save confirmation and the post-save notice.
        ''' </summary>
        Public Sub EmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Main_IsValid checks none of the checkboxes, so toggling one only marks the form dirty;
        ''' Save enables if the required values are already present.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub IsStatementLimitExceededRecipientCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub IsUseCase4AuthorisedCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub OfficePhoneTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Also calls RefreshState because the clear button is disabled while no image is set.
        ''' Without this call, Clear would keep its earlier state after an image is chosen or
        ''' removed.
        ''' </summary>
        Public Sub SignatureImagePictureBox_ImageChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' User initials are required by Main_IsValid.
        ''' </summary>
        Public Sub UserInitialsTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' User name is required by Main_IsValid; for an existing record RefreshState makes this
        ''' box read-only, so this handler mainly fires on new records.
        ''' </summary>
        Public Sub UserNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The role drives several derived values. It clears the client, looks up IsWebUser and
        ''' IsWindowsUser for the chosen role, and copies the role's auto-collapse defaults into the
        ''' two checkboxes, replacing whatever was ticked. With no role selected, all four derived
        ''' values become False.
        ''' </summary>
        Public Sub UserRoleIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' If it is blank, blank out the ClientID
                    If Not .UserRoleIDComboBox.SelectedValue.HasValue Then
                        ' Together with the next check, this clears the client selection both for
                        ' a blank and for a filled role, so every role change means choosing the
                        ' client again.
                        .ClientIDComboBox.SelectedValue = Nothing
                    End If

                    ' If it is filled, blank out the ClientID
                    If .UserRoleIDComboBox.SelectedValue.HasValue Then
                        .ClientIDComboBox.SelectedValue = Nothing
                    End If

                    If .UserRoleIDComboBox.SelectedValue.HasValue Then
                        ' IsWebUser is read through the DBUserRole data layer, while the three
                        ' flags below come from DBUserRole_SimpleList; each flag is fetched by its
                        ' own Get call for the same role ID.
                        .IsWebUser = APSV.DataLayer.DBUserRole.Get(False, .UserRoleIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Silos.DBUserRole.Fields.IsWebUser)
                    Else
                        .IsWebUser = False
                    End If

                    If .UserRoleIDComboBox.SelectedValue.HasValue Then
                        .IsWindowsUser = APSV.DataLayer.DBUserRole_SimpleList.Get(.UserRoleIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.DBUserRole_SimpleList.Fields.IsWindowsUser)
                    Else
                        .IsWindowsUser = False
                    End If
                    ' Called directly rather than raised by a control, so the default-location
                    ' label shows the required marker for the new IsWindowsUser value before
                    ' validity is recomputed.
                    IsWindowsUser_TextChanged(sender, e)

                    If .UserRoleIDComboBox.SelectedValue.HasValue Then
                        .IsAutoCollapseFilterPanelCheckBox.IsChecked = APSV.DataLayer.DBUserRole_SimpleList.Get(.UserRoleIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.DBUserRole_SimpleList.Fields.IsAutoCollapseFilterPanel)
                    Else
                        .IsAutoCollapseFilterPanelCheckBox.IsChecked = False
                    End If

                    If .UserRoleIDComboBox.SelectedValue.HasValue Then
                        .IsAutoCollapseLeftMenuCheckBox.IsChecked = APSV.DataLayer.DBUserRole_SimpleList.Get(.UserRoleIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.DBUserRole_SimpleList.Fields.IsAutoCollapseLeftMenu)
                    Else
                        .IsAutoCollapseLeftMenuCheckBox.IsChecked = False
                    End If

                    ' Marked dirty only after the derived values are set, so the permission
                    ' refresh validates against the new role's IsWindowsUser.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)
                    ' Re-evaluates the client combo's read-only rule, which depends on whether the
                    ' newly selected role is client-internal.
                    RefreshState()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Only updates the label caption. The trailing asterisk marks default location as
        ''' required, matching the IsWindowsUser check in Main_IsValid. It neither marks the form
        ''' dirty nor refreshes permissions.
        ''' </summary>
        Public Sub IsWindowsUser_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If .IsWindowsUser Then
                        .DefaultLocationIDComboBox_Label.Caption = "Default Location: *"
                    Else
                        .DefaultLocationIDComboBox_Label.Caption = "Default Location: "
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified)

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region


        ''' <summary>
        ''' Sets the modal permission type of the three main buttons from the dirty flag,
        ''' Main_IsValid and whether a DBUserID exists; userInteractionType and gridName are not
        ''' read. Example: a new record with no DBUserID and every required value filled in, after
        ''' one edit, gives Save Enabled, Cancel captioned &amp;Cancel, and Delete Disabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                Dim isDataDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim Main_IsValidMustBeTrue As Boolean = True
                Static mustNotBeDirty As Boolean

                If Not Main_IsValid() Then
                    Main_IsValidMustBeTrue = False
                End If

                If isDataDirty <> mustNotBeDirty Then
                    mustNotBeDirty = isDataDirty
                End If


                ' Both conditions are needed. A dirty form with no user name gives Disabled, and a
                ' valid but unchanged form also gives Disabled.
                If isDataDirty AndAlso Main_IsValidMustBeTrue Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If


                ' A clean form restores the button's default caption and a dirty one shows
                ' &Cancel. Cancel itself is enabled in both cases.
                If Not isDataDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled


                ' Delete is available only for a record that already has a DBUserID.
                If .DBUserID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns False at the first missing required value, checked in this order: default
        ''' location (Windows users only), display name, email, initials, user name, role. Text
        ''' values are tested only against Nothing, with no format check.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                If .IsWindowsUser Then
                    If Not .DefaultLocationIDComboBox.SelectedValue.HasValue Then
                        Return False
                    End If
                End If

                If .DisplayNameTextBox.Value Is Nothing Then
                    Return False
                End If

                If .EmailAddressTextBox.Value Is Nothing Then
                    Return False
                End If

                If .UserInitialsTextBox.Value Is Nothing Then
                    Return False
                End If

                If .UserNameTextBox.Value Is Nothing Then
                    Return False
                End If

                If Not .UserRoleIDComboBox.SelectedValue.HasValue Then Return False

                Return True
            End With
        End Function

#End Region


        ''' <summary>
        ''' Builds the snapshot from four flags in constructor order: no DBUserID (new record),
        ''' DBUserID present (edit), no signature image, and role not client-internal. The last flag
        ''' is True when no role is chosen or the role's IsClientInternal field exactly matches
        ''' False. OrElse keeps SelectedDataRow from being read when there is no role.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(
                    Not .DBUserID.HasValue,
                    .DBUserID.HasValue,
                    (.SignatureImagePictureBox.Image Is Nothing),
                    (Not .UserRoleIDComboBox.SelectedValue.HasValue OrElse GeneralHelpers.ExactMatch(.UserRoleIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.DBUserRole.Fields.IsClientInternal), False)))

            End With

        End Function

        ''' <summary>
        ''' Resets state permissions on five controls before applying the rules, so a restriction
        ''' from an earlier snapshot is dropped once its condition no longer holds. For example,
        ''' choosing a client-internal role after a non-internal one makes the client combo editable
        ''' again. Save and Delete get no state rule here and are only reset and reapplied.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .ClientIDComboBox.ControlPermissions.ResetState()
                    .UserNameTextBox.ControlPermissions.ResetState()
                    .Main_ClearSignatureImageButton.ControlPermissions.ResetState()

                    If _currentState.UserRoleID_IsNotClientInternal Then
                        ' Applies when no role is chosen or the role is not client-internal; the
                        ' client can then be viewed but not changed.
                        .ClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    End If

                    If _currentState.Edit Then
                        'UserName cannot be edited for existing records - UserInitials are keyed instead
                        .UserNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    End If

                    ' With no image present there is nothing to clear, so the button is disabled.
                    If _currentState.HasNoSignatureImage Then
                        .Main_ClearSignatureImageButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    End If

                    ' The rules above only set permission types; these Apply calls are what make
                    ' them take effect on the controls.
                    .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
                    .UserNameTextBox.ControlPermissions.ApplyPermissionType()
                    .Main_ClearSignatureImageButton.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub


        ''' <summary>
        ''' Any of three checks can end the save without a message: the button permission is not
        ''' Enabled, the binder's pre-save returns False, or the user cancels the email-change
        ''' prompt. Once Main_Save has run, Main_PostSave_Action is called whether or not it
        ''' succeeded.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim saveTable As Boolean = True
            Dim saveResult As Boolean = True

            With _cfg.Fields

                ' Guards direct calls, such as the one from KeyDown, as well as real clicks.
                If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then Exit Sub


                If Not _cfg.DataBinder.Main_PreSave Then
                    Exit Sub
                End If

                If Not _cfg.BusinessLogic.Main_PreSave_Action Then
                    Exit Sub
                End If

                ' The binder's result decides the close-on-save result, the post-save messages and
                ' the reload below.
                saveResult = _cfg.DataBinder.Main_Save()

                If saveResult And saveTable Then

                    ' Close-on-save ends the dialog with OK.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If

                _cfg.BusinessLogic.Main_PostSave_Action(saveResult)

                If saveResult And saveTable Then
                    ' Runs after Main_PostSave_Action, which reads the display name and the
                    ' previous ID and email from the fields. Unless the screen resets or closes,
                    ' it reloads the just-saved DBUserID, so a new user reopens as an existing
                    ' record.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    ElseIf Not _cfg.IsCloseOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.DBUserID = .DBUserID
                        _cfg.Refresh()
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Closes without looking at the dirty flag, so unsaved edits are dropped without a prompt.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub


        ''' <summary>
        ''' AndAlso makes the binder delete run only after a Yes answer. The dialog result becomes
        ''' OK only when the binder reports success, and this method does not call Close itself.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes AndAlso
                    _cfg.DataBinder.Delete() Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End With
        End Sub

        ''' <summary>
        ''' Always returns True and shows nothing when the save failed. With no PrevDBUserID the
        ''' record counts as newly added, and one message is chosen in priority order: single
        ''' sign-on, then web user, then the temporary-password text. For an existing record, a
        ''' message appears only for a web user whose email differs from PrevEmailAddress.
        ''' </summary>
        Friend Function Main_PostSave_Action(isTabSuccess As Boolean) As Boolean
            With _cfg.Fields

                If Not isTabSuccess Then Return True

                If Not .PrevDBUserID.HasValue Then
                    ' must be a new record or a new webuser
                    If .IsSingleSignOn Then
                        MessageBoxHelper.ShowOK(String.Format("The User '{0}' has been added.{1}{2}They will receive an email containing instructions on how to log in as a Single Sign On User.", .DisplayNameTextBox.Value, vbCrLf, vbCrLf))
                    ElseIf .IsWebUser Then
                        MessageBoxHelper.ShowOK(String.Format("The User '{0}' has been added.{1}{2}They will receive an email containing instructions on how to verify their email address and set their password.", .DisplayNameTextBox.Value, vbCrLf, vbCrLf))
                    Else
                        MessageBoxHelper.ShowOK(String.Format("The User {0} has been added.{1}{2}They will receive an email containing their username and a temporary password. They will be required to change their password on first login.", .DisplayNameTextBox.Value, vbCrLf, vbCrLf))
                    End If
                Else
                    ' existing record
                    If .IsWebUser AndAlso .PrevEmailAddress <> .EmailAddressTextBox.Value Then
                        MessageBoxHelper.ShowOK($"The User Email Address has been changed.{vbCrLf}{vbCrLf}They will receive an email containing instructions on how to verify their new email address and set their password.")
                    End If
                End If
            End With

            Return True

        End Function

        ''' <summary>
        ''' Asks for confirmation only for an existing web user whose email differs from
        ''' PrevEmailAddress. OK returns True; Cancel returns False, which makes
        ''' MainSaveButton_Click stop before saving. New records and non-web users always return
        ''' True.
        ''' </summary>
        Public Function Main_PreSave_Action() As Boolean

            With _cfg.Fields

                If .DBUserID.HasValue AndAlso .IsWebUser AndAlso
                        .PrevEmailAddress <> .EmailAddressTextBox.Value Then

                    Return MessageBoxHelper.ShowOKCancel("Are you sure you want to change this user's email address? The user will be sent an email asking them to verify the new address.") = DialogResult.OK

                End If

            End With

            Return True

        End Function

    End Class
End Namespace
