' Handles user input on the editor screen for a remote server record. It works through the
' Configuration passed to the constructor, which holds the fields, the data binder, the dialog
' form and the abort flags. Every field change marks the data binder dirty and recomputes the Save
' and Cancel button permissions from the dirty and valid flags. Keyboard shortcuts move focus,
' highlight those buttons, or fire their click handlers. RefreshState derives new or edit mode
' from RemoteServerID and locks fields in edit mode. The handlers that catch exceptions send them
' to SetAbortAndClose and then show MainForm.ScreenCriticalError if the abort flag is set.
Imports GALROREN.Common.Structures

Namespace RemoteServer.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen context; every method here reads or changes state through it rather than
    ''' holding its own copies.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only by RefreshState, so CurrentState returns Nothing until RefreshState has run at
    ''' least once.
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
    ''' F7 and F8 call SelectNextControl with opposite Boolean arguments to move focus between
    ''' controls. F12 and F11 only highlight Save and Cancel, while Alt+S and Alt+C actually run
    ''' them. In "e.Alt And e.KeyCode = Keys.S" the comparison binds first, so this is a Boolean And
    ''' of two flags.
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
                    ' The shortcut does nothing while Save is hidden or disabled, so Alt+S cannot
                    ' save data that Main_RefreshControlPermissions has judged not dirty or not
                    ' valid.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                        .Fields.MainSaveButton.Select()
                        ' Sender and args are Nothing because the click handlers ignore them. Any
                        ' exception raised by MainSaveButton_Click, which has no handler of its
                        ' own, is caught by this method's Catch blocks.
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
            ' ScreenDataException carries extra parameter text and a user-facing message, which
            ' are passed on; any other exception is passed alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs on every path, so the critical-error screen appears whenever the abort flag has
            ' been set, whether by the Catch blocks or earlier.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' All change handlers below follow this pattern. Any edit marks the record dirty and
    ''' re-evaluates permissions, so Save becomes Editable as soon as the form is both dirty and
    ''' valid.
    ''' </summary>
    Public Sub AdminNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim f As Fields = _cfg.Fields
            f = Nothing

            ' Marked dirty on every change, even if the text is typed back to its original value;
            ' only a reload clears it.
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

    Public Sub DisplayNameTextBox_TextChanged(sender As Object, e As EventArgs)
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

    Public Sub EmailSignatureTextBox_TextChanged(sender As Object, e As EventArgs)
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
    ''' Toggling the checkbox counts as an edit the same way a text change does.
    ''' </summary>
    Public Sub IsSecureCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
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

    Public Sub LoginPasswordTextBox_TextChanged(sender As Object, e As EventArgs)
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

    Public Sub PortTextBox_TextChanged(sender As Object, e As EventArgs)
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

    Public Sub RootFolderTextBox_TextChanged(sender As Object, e As EventArgs)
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

    Public Sub ServerNameTextBox_TextChanged(sender As Object, e As EventArgs)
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
    ''' Choosing a server type both dirties the record and can satisfy the SelectedValue.HasValue
    ''' check in Main_IsValid.
    ''' </summary>
    Public Sub ServerTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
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

    Public Sub UNCFolderTextBox_TextChanged(sender As Object, e As EventArgs)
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

    Public Sub UserNameTextBox_TextChanged(sender As Object, e As EventArgs)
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
    ''' Starts False and is overwritten whenever the dirty value read in
    ''' Main_RefreshControlPermissions differs from it.
    ''' </summary>
    Private _oldMainDataIsDirtyValue As Boolean 'we keep track of the old "changed" / dirty value

    ''' <summary>
    ''' Sets only the ModalPermissionType of the two buttons, leaving StatePermissionType to
    ''' RefreshState. Example: dirty True and every required field filled gives an Editable Save.
    ''' Dirty True but PortTextBox.Value Nothing fails Main_IsValid and hides Save. Dirty False
    ''' always hides Save. Cancel stays Editable in every case.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim f As Fields = _cfg.Fields
        Dim mainDataIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim mainDataIsValid As Boolean = True
        If Not Main_IsValid() Then mainDataIsValid = False

        If mainDataIsDirty <> _oldMainDataIsDirtyValue Then
            _oldMainDataIsDirtyValue = mainDataIsDirty
        End If

        If mainDataIsDirty AndAlso mainDataIsValid Then
            f.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
        Else
            f.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

        If mainDataIsDirty = False Then
            f.MainCancelButton.ResetCaption()
        Else
            ' The ampersand marks C as the mnemonic, matching the Alt+C shortcut handled in
            ' KeyDown; when the form is clean the control's default caption is restored.
            f.MainCancelButton.Caption = "&Cancel"
        End If

        f.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Editable
        f = Nothing
    End Sub

    ''' <summary>
    ''' Only admin name, port, server name, server type and user name are required. A text field
    ''' fails only when its Value is Nothing, and display name, e-mail signature, password, folders
    ''' and the secure flag are never checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        Dim f As Fields = _cfg.Fields
        If f.AdminNameTextBox.Value Is Nothing Then Return False
        If f.PortTextBox.Value Is Nothing Then Return False
        If f.ServerNameTextBox.Value Is Nothing Then Return False
        If Not f.ServerTypeIDComboBox.SelectedValue.HasValue Then Return False
        If f.UserNameTextBox.Value Is Nothing Then Return False
        f = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Exactly one of the two flags passed to State is True: the first when RemoteServerID has no
    ''' value, the second when it has one. RefreshState reads the second through CurrentState.Edit.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .RemoteServerID.HasValue, .RemoteServerID.HasValue)
        End With
    End Function

    ''' <summary>
    ''' In edit mode the admin name and server type controls are disabled. In new mode all three
    ''' controls keep their reset permissions.
    ''' </summary>
    Public Sub RefreshState()
        Try
            Dim f As Fields = _cfg.Fields
            _currentState = GetState()

            ' Resetting before the conditional assignments keeps a Disabled state from an earlier
            ' edit-mode refresh from surviving into new mode.
            f.MainSaveButton.ControlPermissions.ResetState()
            f.AdminNameTextBox.ControlPermissions.ResetState()
            f.ServerTypeIDComboBox.ControlPermissions.ResetState()

            If CurrentState.Edit Then f.AdminNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            If CurrentState.Edit Then f.ServerTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

            ' Changes to StatePermissionType take effect on the controls only after
            ' ApplyPermissionType is called.
            f.AdminNameTextBox.ControlPermissions.ApplyPermissionType()
            f.ServerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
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
    ''' The button's own permission is checked again here, so a direct call cannot save while Save
    ''' is hidden. Main_PreSave must return True before Main_Save runs. There is no Try block here,
    ''' so exceptions go to the caller.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        ' Never changed below, so every showSaveMessage test reduces to whether Main_Save returned
        ' True.
        Dim showSaveMessage As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editable Then
                If _cfg.DataBinder.Main_PreSave() Then

                    Dim saved As Boolean = _cfg.DataBinder.Main_Save()

                    If saved And showSaveMessage Then
                        If _cfg.IsCloseOnSave Then
                            ' Setting DialogResult on a modal WinForms dialog closes it with OK.
                            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                        Else
                            ' Neither close nor reset: the screen reloads the same record by
                            ' copying the current RemoteServerID into SpawnParameters and
                            ' refreshing with IsInitialised cleared.
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.RemoteServerID = .RemoteServerID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    ' Separate from the block above, so with IsCloseOnSave and IsResetOnSave both
                    ' True a successful save sets OK and also reinitialises the screen.
                    If (saved And showSaveMessage) AndAlso _cfg.IsResetOnSave = True Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Closes with Cancel whatever the dirty state, so unsaved edits are discarded without any
    ''' prompt shown here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields
        f = Nothing

        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub

End Class
End Namespace
