' Runs the editor screen's user-facing rules: keyboard shortcuts, change handlers, save-button
' enabling, add/edit state, and the save and cancel actions. Change handlers mark the shared data
' binder dirty where needed and then call Main_RefreshControlPermissions. That method combines the
' dirty flag with Main_IsValid to decide whether Save is enabled. Saving goes through the data
' binder and then closes the dialog, reloads the saved record, or resets the screen, depending on
' the configuration's flags. Every handler that catches exceptions hands them to the
' configuration's abort-and-close mechanism rather than rethrowing.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers

Namespace AssetPreCheckIn.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared configuration that owns the fields, data binder, dialog form and save/close
        ''' flags; every method here reads or changes state through it.
        ''' </summary>
        Private ReadOnly _cfg As Editor.Configuration

        ''' <summary>
        ''' Set only by RefreshState, so it stays at the default (both flags False) until the first
        ''' refresh.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Editor.Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward. F11 and F12 only highlight the buttons. Alt+C
        ''' and Alt+S run cancel and save, but only while that button's current permission is
        ''' Enabled. The branches are exclusive, so one key press triggers at most one action.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Windows.Forms.Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            _cfg.Fields.MainSaveButton.Select()
                            ' MainSaveButton_Click checks the permission again itself; selecting
                            ' the button first moves focus off the edited control before saving.
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            _cfg.Fields.MainCancelButton.Select()
                            ' Closes the dialog with a Cancel result and no unsaved-changes
                            ' prompt.
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                ' Runs whether or not this handler threw, so a previously set abort flag also
                ' triggers the critical-error path here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The name box mirrors the chosen client and is cleared when no client is set, so it never
        ''' shows the name of an earlier client. This handler does not mark the form dirty, but it
        ''' does refresh permissions.
        ''' </summary>
        Sub ConsignmentClientID_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .ConsignmentClientID.HasValue Then
                        ' Reads the client's name column for the selected ID.
                        .ConsignmentClientNameTextBox.Value = APSV.DataLayer.Client.Get(.ConsignmentClientID).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                    Else
                        .ConsignmentClientNameTextBox.Value = Nothing
                    End If
                    Main_RefreshControlPermissions(UserInteractionType.Changed, Nothing)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "ConsignmentClientID_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "ConsignmentClientID_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Sub ReturnReasonIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Dirty must be set before the refresh, because the refresh reads IsDirty to
                    ' decide whether Save is enabled.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Changed, Nothing)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "ReturnReasonIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "ReturnReasonIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Sub TrackingCodeTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Changed, Nothing)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "TrackingCodeTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "TrackingCodeTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Save is enabled only when the screen is both dirty and valid. For example, dirty with a
        ''' client and reason chosen but no tracking code gives AccessDenied. Cancel is always
        ''' enabled. Its caption becomes "&amp;Cancel" once there are unsaved changes, and its Alt+C
        ''' mnemonic matches KeyDown. When the screen is clean, the caption goes back to its
        ''' default.
        ''' </summary>
        Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' A Static local in an instance method keeps one value per BusinessLogic instance
            ' across calls.
            Static lastMainIsDirty As Boolean
            With _cfg.Fields
                Dim mainIsDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim mainIsValid As Boolean = True
                If Not Main_IsValid() Then
                    mainIsValid = False
                End If
                If mainIsDirty <> lastMainIsDirty Then
                    lastMainIsDirty = mainIsDirty
                End If
                If mainIsDirty AndAlso mainIsValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
                If Not mainIsDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Checks run in order and the first missing value returns False. A client ID, a selected
        ''' return reason and a non-Nothing tracking code are all required.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If Not .ConsignmentClientID.HasValue Then
                    Return False
                ElseIf Not .ReturnReasonIDComboBox.SelectedValue.HasValue Then
                    Return False
                ElseIf .TrackingCodeTextBox.Value Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End With
        End Function

        ''' <summary>
        ''' Add and Edit are always opposites. A record with no AssetPreCheckInID yet is being
        ''' added, and one that has an ID is being edited.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Add:=Not .AssetPreCheckInID.HasValue,
                                 Edit:=.AssetPreCheckInID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' Recomputes the add/edit state, then resets the save button's permission state and
        ''' reapplies it, so the button matches the latest permissions.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetPreCheckIn\AssetPreCheckIn.Editor\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing unless Save is currently enabled and Main_PreSave approves. Since validate
        ''' is always True, the outcome after Main_Save depends only on whether the save succeeded.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim validate As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim mainSaveResult As Boolean = _cfg.DataBinder.Main_Save()
                        If mainSaveResult And validate Then
                            If _cfg.IsCloseOnSave Then
                                ' Setting DialogResult on a modal WinForms dialog closes it with
                                ' OK.
                                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised and passing the saved ID back in the
                                ' spawn parameters makes Refresh reload the controls and run
                                ' PostInitialise again, this time for the stored record.
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.AssetPreCheckInID = .AssetPreCheckInID
                                _cfg.Refresh()
                            End If
                        End If
                        ' Reset-on-save refreshes without passing the saved ID. If IsCloseOnSave
                        ' is also True, this runs after the OK result has already been set.
                        If mainSaveResult And validate AndAlso _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
