Imports RalnoRo

Namespace AssetCheckIn.Editor

    ''' <summary>
    ''' Keyboard and close-button handling for the check-in message dialog (opened from
    ''' AssetCheckIn.List). Written after AssetServiceItem_Notes.Editor's BusinessLogic, the same
    ''' one-button dialog; everything is reached through the shared Configuration.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    Select Case e.KeyCode
                        Case Keys.F11
                            'Default Cancel Button for this form is the key F11.
                            'This allows for Fastpaths navigations to not get wrongly
                            'taken as a Cancel
                            _cfg.Fields.MainCancelButton.Highlight()
                        Case Keys.C
                            'Alt C, Cancel Button
                            If e.Alt Then
                                ' Alt+C closes the screen only when this user may use the cancel
                                ' button, so the keyboard cannot bypass a button the permissions
                                ' restrict.
                                If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Editable Then
                                    _cfg.Fields.MainCancelButton.Select()
                                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                                End If
                            End If
                    End Select
                End With
            Catch se As Common.Structures.ScreenDataException
                ' Both catch blocks only mark the screen to abort. The Finally block then reports
                ' it once through MainForm.ScreenCriticalError.
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetCheckIn\AssetCheckIn.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetCheckIn\AssetCheckIn.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' DialogResult is set before Close so the caller reads Cancel rather than the
                ' form's default result.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class
End Namespace
