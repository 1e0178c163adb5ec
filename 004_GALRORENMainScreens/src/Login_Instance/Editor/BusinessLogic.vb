Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace Login_Instance.Editor
''' <summary>
''' Handles the instance login's buttons and keyboard shortcuts and routes failures to the
''' configuration's abort-and-close reporting.
''' </summary>
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus back and forward, while Alt+L and Alt+C select a button and run its
    ''' click handler. Any exception marks the screen for abort, and the Finally block reports it
    ''' once.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Return
                End If

                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.L Then
                    .Fields.MainSaveButton.Select()
                    ' The handler is called directly with Nothing for sender and e; neither
                    ' handler reads them.
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.C Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    Return
                End If

            End With
        Catch ex As GALROREN.Common.Structures.ScreenDataException
            ' A ScreenDataException passes on its parameter text and user message; any other
            ' exception passes only itself.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' AndAlso stops the web service call in Main_Save from running until Main_PreSave has
            ' passed. Setting DialogResult closes a dialog that is shown modally.
            If _cfg.DataBinder.Main_PreSave AndAlso _cfg.DataBinder.Main_Save Then
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The reset's Boolean result is not used; Main_PasswordReset shows its own messages.
    ''' </summary>
    Public Sub PasswordResetButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            _cfg.DataBinder.Main_PasswordReset()
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' No validation and no error handling: cancel just closes with DialogResult Cancel.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub

End Class
End Namespace
