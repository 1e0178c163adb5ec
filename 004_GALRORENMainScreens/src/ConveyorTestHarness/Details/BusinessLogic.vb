' Routes this screen's events to the configuration that owns it, which is passed in at
' construction and holds all shared state. Each Post, Get and Clear handler for the four tabs
' forwards the click to a method on the configuration's CustomMethods. It stores the returned
' result in CustomMethodResult and shows its user message in an OK box when there is one. Two view
' buttons open the asset check-in and conveyor asset list screens. Tab changes and key presses are
' relayed here from the configuration.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace ConveyorTestHarness.Details
Public Class BusinessLogic
    ''' <summary>
    ''' Set once in the constructor and shared with the configuration's other collaborators; every
    ''' handler reads Fields, CustomMethods and the result slot through it.
    ''' </summary>
    Private ReadOnly _cfg As Details.Configuration

    Sub New(config As Details.Configuration)
        _cfg = config
    End Sub

    Friend Sub TabChanged(sender As Object, e As EventArgs)
        ' Re-runs the configuration's full Refresh, which rebinds controls only when the binder is
        ' dirty and then reselects the initial control.
        _cfg.Refresh()
    End Sub

    Public Sub VIEWASSETCHECKINBUTTON_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            ' Each click opens a new list screen with fresh, empty spawn parameters, so nothing
            ' from this screen is passed to it.
            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.AssetCheckIn.List.Configuration), New GALROREN.Main.Screens.AssetCheckIn.List.SpawnParameters(), False)
        End With
    End Sub
    Public Sub VIEWCONVEYORASSETBUTTON_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ConveyorAsset.List.Configuration), New GALROREN.Main.Screens.ConveyorAsset.List.SpawnParameters(), False)
        End With
    End Sub
    Public Sub Login_PostButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                ' The result is kept on the configuration rather than in a local, so each handler
                ' overwrites the outcome left by the previous one.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Login_PostButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                ' A failing custom method is only logged and the screen stays open, unlike KeyDown
                ' and Refresh, which mark the screen for abort.
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub

    Public Sub Login_ClearButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                ' The Clear button calls the reset method for the tab, not a method named after
                ' the click.
                _cfg.CustomMethodResult = _cfg.CustomMethods.LoginReset(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub
    Public Sub ConveyorMode_GetButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.ConveyorMode_GetButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub

    Public Sub ConveyorMode_ClearButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.ConveyorModeReset(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub
    Public Sub AssetCheckIn_PostButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.AssetCheckIn_PostButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub

    Public Sub AssetCheckIn_ClearButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.AssetCheckInReset(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub
    Public Sub ConveyorLane_ByAssetSerialNo_PostButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.ConveyorLane_ByAssetSerialNo_PostButton_Click(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub
    Public Sub ConveyorLane_ByAssetSerialNo_ClearButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Try
                ' This tab's Clear button is paired with the ReSort reset, matching the ReSort
                ' fields on the same tab.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ReSortReset(sender, e)
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End With
    End Sub


    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' F11 and Alt+C leave early, and no other key is acted on here either, so a key
                ' press only reaches the error handling below if something throws.
                If e.KeyCode = Keys.F11 Then
                    Exit Sub
                End If
                ' The comparison binds tighter than And, so this reads as Alt And (KeyCode = C)
                ' and needs both.
                If e.Alt And e.KeyCode = Keys.C Then
                    Exit Sub
                End If
            End With
        Catch ex As ScreenDataException
            ' The exception's parameter text and user message are kept so that the critical-error
            ' report can show them.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This runs on every path, so an abort flag that was already set before the key press
            ' also triggers the critical-error report.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

End Class
End Namespace
