Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Main.Screens.FileRef.Editor.Configuration
Imports GALROREN.Main.Screens.FileRef.Editor.State

Namespace FileRef.Editor

    ''' <summary>
    ''' Screen rules for the file reference editor: keyboard shortcuts, Save/Cancel/Delete
    ''' permissions, required-field checks and the save, close or reset sequence. All state is read
    ''' and written through the Configuration passed in.
    ''' </summary>
    Public Class BusinessLogic

#Region " State Control "

        Private ReadOnly _cfg As Configuration

        Private _currentState As GALROREN.Main.Screens.FileRef.Editor.State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' F7/F8 move to the previous/next tab stop, F11/F12 highlight Cancel/Save, and Alt+C/Alt+S
        ''' run Cancel/Save. Each match returns, so one key press triggers at most one shortcut.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        ' Shift Tab - previous
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Return
                    End If

                    If e.KeyCode = Keys.F8 Then
                        ' Tab - next
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Return
                    End If

                    If e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Return
                    End If

                    ' Alt+S calls the same click handler as the button, with Nothing for sender
                    ' and event args, so Main_PostSave receives Nothing for both.
                    If e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut does nothing unless Save currently has Modify permission.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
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
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException supplies parameter and user message text for the abort.
                ' Any other exception aborts with the exception only. The Finally reports a
                ' critical error whenever the abort flag is set, whether or not this call set it.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        Private rf As Boolean

#End Region

#Region " Control Events "

        Public Sub FileNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' This event should refresh the Controls if required, so by marking them as dirty and by verifying them 
                    ' we guarantee that the Controls will be refreshed on the next screen Refresh.
                    _cfg.DataBinder.IsDirty = True

                    ' Re-evaluates Save and Delete on every change to the file name, so Save
                    ' becomes available as soon as the required fields are filled.
                    Main_RefreshControlPermissions(UserInteractionType.Modified)

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


#End Region

#Region " Screen Level Business Rules "

        ''' <summary>
        ''' canSave is always True here, so Save depends only on Main_IsValid. Cancel always gets
        ''' Modify, and Delete is allowed only when FileRefID has a value, which is the Edit state.
        ''' Neither parameter is read in this method.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' All CanSave Conditions are ValidationErrors and current changes will cause Control Permission className to occur
            ' Return True = Can Save, False = Cannot Save
            Dim canSave As Boolean = True
            Dim isValid As Boolean = True
            Dim isInvalid As Boolean = Not Main_IsValid()

            If isInvalid Then
                isValid = False
            End If

            If canSave <> rf Then
                ' Cache the Previous Validation state for use in all Screen Event methods
                rf = canSave
            End If

            With _cfg.Fields

                ' Set Can Save Permission
                If canSave AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If

                If canSave Then
                    ' The ampersand makes Alt+C the mnemonic for this caption in Windows Forms.
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainCancelButton.ResetCaption()
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modify

                ' Set Delete Button Access
                If .FileRefID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If

            End With

        End Sub

        ' Validations that are always to be applied to every major action in the screen, i.e.: Save, Delete, Close
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                ' Only Nothing fails the reference checks, and only a missing value fails the
                ' nullable checks. A size of 0 still passes.
                If .FileChecksum Is Nothing Then Return False
                If Not .FileSizeMB.HasValue Then Return False
                If Not .FileSubTypeID.HasValue Then Return False
                If .FileExtensionTextBox.Value Is Nothing Then Return False
                If .FileNameTextBox.Value Is Nothing Then Return False
                Return True
            End With

        End Function

#End Region

#Region " State Control Methods "

        ''' <summary>
        ''' Add when FileRefID has no value and Edit when it has one, so exactly one of the two is
        ''' True.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(Not .FileRefID.HasValue, .FileRefID.HasValue)

            End With

        End Function

        ''' <summary>
        ''' Resets and re-applies the Save and Delete permissions, so the modal types set by
        ''' Main_RefreshControlPermissions take effect.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

        ''' <summary>
        ''' Runs only when Save has Modify permission and Main_PreSave returns True. isValid never
        ''' changes from True, so the outcome depends on Main_Save alone.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim saveResult As Boolean = True
            Dim isValid As Boolean = True

            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then

                If _cfg.DataBinder.Main_PreSave() Then

                    ' Save
                    saveResult = _cfg.DataBinder.Main_Save()

                    If saveResult And isValid Then

                        ' If valid and saved successfully, we need to Close or Reset
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            ' When neither close nor reset-on-save applies, the screen
                            ' reinitialises now. The reset-on-save case waits until Main_PostSave
                            ' has run.
                            If Not _cfg.IsResetOnSave Then

                                ' We make the Screen Initialised = False so that all Screen Control Permissions, 
                                ' Managed Lists and anything that is a once-off Initialisation operation gets reset as wall (i.e.: Grids)
                                ' Also we make sure that the Controls are refreshed by setting DataBinder.IsDirty = True
                                _cfg.IsInitialised = False
                                _cfg.Refresh()

                            End If
                        End If
                    End If

                    ' Main_PostSave runs even when Main_Save failed and receives saveResult so it
                    ' can tell. If it throws, the exception is logged and the reset below is
                    ' skipped.
                    Try

                        ' * this needs to run after the _cfg.DataBinder.Main_Save() *
                        ' As this will be run after a Save occurs, try to recover from any UnHandled Exceptions.
                        ' Posts the message if there is one.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, saveResult)

                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        End If

                    Catch ex As Exception
                        'UnHandledValidationHandler not required anymore as MessageBox shows takes care of containing
                        MainForm.LogCustomMethodException(ex)

                        ' We return to avoid an infinite loop
                        Return

                    End Try

                    ' The reset refresh runs only after Main_PostSave has finished and any message
                    ' from it has been shown.
                    If saveResult And isValid AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Closes with Cancel and does no saving or validity check.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

#Region " Delete Button "

        ''' <summary>
        ''' Delete_Action always returns True here, so the dialog always ends with OK.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                If _cfg.BusinessLogic.Delete_Action() Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

            End With

        End Sub

        ''' <summary>
        ''' Only clears FileRefID in the fields. On the next refresh, GetState reports Add and
        ''' Delete is denied.
        ''' </summary>
        Friend Function Delete_Action() As Boolean

            With _cfg.Fields

                .FileRefID = Nothing

                Return True
            End With

        End Function

#End Region

    End Class

End Namespace
