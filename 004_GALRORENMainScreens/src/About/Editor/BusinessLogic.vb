' Handles keys and the cancel action of the About dialog, reaching its fields and form through the
' configuration given to the constructor. KeyDown routes Alt+C to CancelButton_Click through the
' configuration's BusinessLogic, and any exception caught there marks the configuration to abort
' and close before the main form reports it.
Option Strict On
Option Explicit On

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.WinForms.Interfaces
Imports GALROREN.Common.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Security.Interfaces
Imports GALROREN.Common.WinForms.Controls.Grids.CommandBars


Namespace About.Editor

''' <summary>
''' Keyboard and close handling for the About dialog. All state is reached
''' through the shared configuration.
''' </summary>
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' F11 only highlights the cancel button and returns, so no later key check runs
                ' for it.
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If
                If e.Alt And e.KeyCode = Keys.C Then
                    ' Alt+C cancels only while the button is enabled and editable; otherwise the
                    ' key is still consumed by the Exit Sub below.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledAndEditable Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs on every path, so an abort flag already set on the configuration is reported
            ' too.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' close screen
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            ' DialogResult is set to Cancel before Close, so whoever opened the dialog sees it as
            ' cancelled.
            _cfg.DialogForm.Close()

        End With
    End Sub
End Class
End Namespace
