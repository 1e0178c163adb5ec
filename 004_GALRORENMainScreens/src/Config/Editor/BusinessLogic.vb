' Handles the options editor's keys, edits, save and cancel, acting through the Configuration
' passed in. Any edited control calls Control_Changed, which marks the DataBinder dirty and then
' recomputes permissions. RefreshControlPermissions touches the main form only when the dirty flag
' has flipped since its last run, but it resets the Save and Cancel buttons on every call. Alt+S
' and Alt+C go through the same click handlers as the buttons, and every failure in KeyDown ends
' in the main form's critical-error handling.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures

Namespace Config.Editor

    ''' <summary>
    ''' Event handlers for the options editor. It keeps the main form's modal lock in step with
    ''' whether there are unsaved changes. Written after Manufacturer.List's business logic.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Supplies Fields, DataBinder, Refresh and the abort state that every handler here uses.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The dirty value last pushed to the main form; it starts False, so the main form is
        ''' untouched until the first edit.
        ''' </summary>
        Private _isDirty As Boolean

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    ' F12 and F11 only move focus to a button, while Alt+S and Alt+C also click
                    ' it, but only when its current permission is Enabled.
                    If e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Select()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' The sender and event arguments are unused, so Nothing is enough
                            ' here.
                            SaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Select()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With
            Catch ex As ScreenDataException
                ' The exception's parameter text and user message are passed on so the abort shows
                ' them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Either catch above may set the flag, so it is checked once here.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Sub Control_Changed(sender As Object, e As EventArgs)
            ' The flag is set first because the permission pass below reads it from the binder.
            _cfg.DataBinder.IsDirty = True
            RefreshControlPermissions(UserInteractionType.Change)
        End Sub

        Sub RefreshControlPermissions(userInteractionType As UserInteractionType)

            With _cfg.Fields

                Dim isDataBinderDirty As Boolean = _cfg.DataBinder.IsDirty

                ' Runs only on a change of state: clean to dirty locks the other windows and both
                ' menus as ReadOnly, dirty to clean restores Enabled, and further edits while
                ' dirty skip this block.
                If isDataBinderDirty <> _isDirty Then
                    _isDirty = isDataBinderDirty
                    App.MainForm.IsModal = isDataBinderDirty

                    Dim permissionType As PermissionType
                    If isDataBinderDirty Then permissionType = PermissionType.ReadOnly Else permissionType = PermissionType.Enabled
                    App.MainForm.SetNonActiveWindows(permissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType
                End If

                ' Save and Cancel are usable only while there are unsaved changes.
                If isDataBinderDirty Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' The new modal types take effect on the buttons only once they are applied.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Sub SaveButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                ' A click or shortcut while Save is not Enabled does nothing.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    Dim result = _cfg.DataBinder.Save()

                    If result.Success Then
                        ' A saved screen is clean; Refresh reloads the stored values.
                        _cfg.DataBinder.IsDirty = False
                        _cfg.Refresh()
                    Else
                        ' Validation failures are only shown to the user; other failures are also
                        ' logged.
                        If result.IsNotValidation Then My.Forms.MainForm.LogScreenProcResultError(result)
                        MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing))
                    End If

                End If
            End With

        End Sub

        ''' <summary>
        ''' Unlike Save, there is no permission check here; KeyDown makes that check before calling.
        ''' </summary>
        Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' Refresh reloads a dirty screen, which drops every unsaved change.
            _cfg.Refresh()
        End Sub

    End Class

End Namespace
