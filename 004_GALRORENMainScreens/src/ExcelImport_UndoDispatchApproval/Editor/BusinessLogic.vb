' Handles the editor's user actions: function-key shortcuts, save and cancel clicks, and the
' button permission changes around the import. Save runs Main_PreSave_Action, which locks both
' buttons, calls CustomMethods.Import and unlocks them again only when the import fails. On
' success the dialog either closes with OK or the screen is refreshed through Configuration,
' depending on its IsCloseOnSave and IsResetOnSave flags. KeyDown and RefreshState turn
' ScreenDataException and other exceptions into the configuration's abort flag and then report a
' critical error to the main form. All state is reached through the shared Configuration given to
' the constructor.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures

Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set only by RefreshState through its backing field; it holds Add when no DispatchOrderID
        ''' is loaded and Edit when one is.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops with wrap-around, and F11
        ''' and F12 only highlight Cancel and Save. Alt+C and Alt+S focus the button and call its
        ''' handler directly, but only when its current permission is Allow, so a locked button
        ''' can't be fired from the keyboard.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            _cfg.Fields.MainSaveButton.Select()
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                            _cfg.Fields.MainCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Sets modal permissions: Save is allowed only when both the write and amendment flags are
        ''' true, and Cancel is always allowed.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields

                Dim IsWriteAuthorised As Boolean = True
                Dim IsAmendmentAuthorised As Boolean = True
                Static inAction As Boolean

                If IsWriteAuthorised <> inAction Then
                    inAction = IsWriteAuthorised
                End If

                If IsWriteAuthorised AndAlso IsAmendmentAuthorised Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow

            End With

        End Sub
        Protected Function GetState() As State
            With _cfg.Fields
                ' Exactly one flag is true: an empty DispatchOrderID gives Add=True, Edit=False,
                ' and a loaded ID gives the reverse.
                Return New State(Not .DispatchOrderID.HasValue, .DispatchOrderID.HasValue)
            End With
        End Function

        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _CurrentState = GetState()
                    ' Resetting before applying makes the save button's control show the
                    ' permission combined from its current settings.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' With the default flags (IsCloseOnSave True, IsResetOnSave False), a successful import
        ''' only sets DialogResult to OK. With both flags False, the screen is re-spawned with the
        ''' same DispatchOrderID and refreshed. With IsResetOnSave True, the screen is refreshed
        ''' after the close branch has run.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                    If _cfg.BusinessLogic.Main_PreSave_Action Then

                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised makes Configuration.Refresh reload
                                ' controls from SpawnParameters and call PostInitialise_Action,
                                ' which re-allows the buttons that Main_PreSave_Action left
                                ' denied.
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.DispatchOrderID = .DispatchOrderID
                                _cfg.Refresh()
                            End If
                        End If

                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If

                    End If
                End If
            End With

        End Sub
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' DialogResult is set before Close so the caller can tell a cancel from an OK
                ' save.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub
        Friend Sub PostInitialise_Action()
            'Called once only after the Initial Form is Made Visible
            With _cfg.Fields
                ' These runtime Allow values are what Main_PreSave_Action swaps for Deny while an
                ' import runs.
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
            End With
        End Sub

        ''' <summary>
        ''' Returns the Success flag of the import result.
        ''' </summary>
        Friend Function Main_PreSave_Action() As Boolean
            With _cfg.Fields

                MousePointerHelper.ShowUIHourGlass()
                ' Both buttons are denied and applied before the import so the user can't click
                ' Save again or cancel while it runs.
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Deny
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Deny
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()

                Dim customMethodResult As ICustomMethodResult = _cfg.CustomMethods.Import

                MousePointerHelper.HideUIHourGlass()
                ' On failure, any user message is shown and both buttons are re-allowed so the
                ' user can retry or close. On success they stay denied until a refresh or until
                ' the dialog closes.
                If Not customMethodResult.Success Then
                    If customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
                    .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
                    .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Allow
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainCancelButton.ControlPermissions.ApplyPermissionType()
                End If

                Main_PreSave_Action = customMethodResult.Success

            End With
        End Function

    End Class

End Namespace
