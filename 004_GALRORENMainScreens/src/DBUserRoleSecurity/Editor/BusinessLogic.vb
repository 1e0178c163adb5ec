' Runs the role permission editor's screen behaviour for Configuration: hotkeys, the permission
' type box's change handler, the Save and Cancel refresh, the Add/Edit state, and the save and
' cancel flows. Configuration.Refresh calls Main_RefreshControlPermissions and then RefreshState,
' and Controller binds the button clicks and the combo change to the handlers here. An edit marks
' DataBinder dirty, and that flag together with Main_IsValid decides whether Save is editable. The
' hotkey, combo and state handlers catch their own errors, record them with SetAbortAndClose, and
' raise MainForm.ScreenCriticalError once the abort flag is set.
Imports GALROREN.Common.Structures

Namespace DBUserRoleSecurity.Editor
''' <summary>
''' Screen logic for the role permission editor (written after RemoteServer.Editor's). It handles hotkeys, marks the data changed on any
''' field edit, decides whether Save and Cancel are offered, and runs the save and cancel flows.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Add/Edit flags from the last RefreshState call; both stay False, the structure's default,
    ''' until that first runs.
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
    ''' F7 and F8 move focus backwards and forwards through the tab stops. F12 and F11 only
    ''' highlight Save and Cancel. Alt+S and Alt+C select the button and run its click handler, each
    ''' only when that button's current permission is Editable.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then ' F7
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then ' F8
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException carries its parameter text and user message into the abort,
            ' while other exceptions go in bare. Either way, the Finally block shows the critical
            ' error once the abort flag is set.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Any change of value marks the record dirty before the buttons are refreshed, so picking a
    ''' type offers Save at once if Main_IsValid also holds.
    ''' </summary>
    Public Sub PermissionTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            Dim f As Fields = _cfg.Fields
            f = Nothing

            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Leave)
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Copied from DataBinder.IsDirty on each Main_RefreshControlPermissions call whenever the two
    ''' differ.
    ''' </summary>
    Private _oldMainDataIsDirtyValue As Boolean 'we keep track of the old "changed" / dirty value

    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim f As Fields = _cfg.Fields
        Dim mainDataIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim mainDataIsValid As Boolean = True
        If Not Main_IsValid() Then mainDataIsValid = False

        If mainDataIsDirty <> _oldMainDataIsDirtyValue Then
            _oldMainDataIsDirtyValue = mainDataIsDirty
        End If

        ' Save is editable only when the data is both dirty and valid, and hidden otherwise. For
        ' example, a freshly loaded record that is not dirty hides Save, and an edit that leaves
        ' the combo with no value keeps it hidden.
        If mainDataIsDirty AndAlso mainDataIsValid Then
            f.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
        Else
            f.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

        ' Unchanged data keeps Cancel's default caption. Once the data is dirty, the caption
        ' becomes Cancel with C as its mnemonic, matching the Alt+C hotkey.
        If mainDataIsDirty = False Then
            f.MainCancelButton.ResetCaption()
        Else
            f.MainCancelButton.Caption = "&Cancel"
        End If

        ' Cancel is made editable whether or not the data is dirty.
        f.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
        f = Nothing
    End Sub

    Public Function Main_IsValid() As Boolean
        ' The permission type is the one value the editor sets, and it is required.
        Return _cfg.Fields.PermissionTypeIDComboBox.SelectedValue.HasValue
    End Function

    Protected Function GetState() As State
        With _cfg.Fields
            ' No UserRoleSecurityID means a new record; an ID means an existing one. CurrentState.Edit
            ' in RefreshState depends on this.
            Return New State(Not .UserRoleSecurityID.HasValue, .UserRoleSecurityID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' Recomputes the Add/Edit state, keeps the role and group boxes disabled, and reapplies Save's
    ''' permission after resetting its state part. Configuration.Refresh runs this after
    ''' Main_RefreshControlPermissions.
    ''' </summary>
    Public Sub RefreshState()
        Try
            Dim f As Fields = _cfg.Fields
            _currentState = GetState()

            ' The role and the group name the row; only the permission type is edited.
            f.MainSaveButton.ControlPermissions.ResetState()
            f.UserRoleNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            f.SecurityGroupNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
            f.UserRoleNameTextBox.ControlPermissions.ApplyPermissionType()
            f.SecurityGroupNameTextBox.ControlPermissions.ApplyPermissionType()
            f.MainSaveButton.ControlPermissions.ApplyPermissionType()

            f = Nothing
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save is Editable and DataBinder.Main_PreSave returns True; a failed
    ''' Main_Save leaves the screen as it is. With the defaults (IsCloseOnSave True, IsResetOnSave
    ''' False), a successful save sets DialogResult to OK, which ends a dialog shown modally.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim showSaveMessage As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                If _cfg.DataBinder.Main_PreSave() Then

                    Dim saved As Boolean = _cfg.DataBinder.Main_Save()

                    If saved And showSaveMessage Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            ' With close and reset both off, the screen re-initialises with the
                            ' saved UserRoleSecurityID, so the record reloads and GetState then
                            ' yields Edit.
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.UserRoleSecurityID = .UserRoleSecurityID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    ' With reset on, the screen is re-initialised and refreshed; this also runs
                    ' when IsCloseOnSave has already set DialogResult above.
                    If (saved And showSaveMessage) AndAlso _cfg.IsResetOnSave = True Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Closes the dialog with DialogResult Cancel whatever the dirty state; no save or confirmation
    ''' happens here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields
        f = Nothing

        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub

End Class
End Namespace
