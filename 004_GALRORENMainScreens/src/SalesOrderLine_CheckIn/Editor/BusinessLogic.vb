' Routes the check-in editor screen's button clicks, Enter-key presses and function-key shortcuts
' to handlers on the shared Configuration object passed to the constructor. Every handler works
' through _cfg: its Fields for controls, its CustomMethods for the screen-specific behaviour, and
' its abort state for failures. The photo and stock-cage buttons store the custom method's result
' in _cfg.CustomMethodResult and show any user message. They only log exceptions, so the screen
' stays open. The keyboard and Enter-key handlers turn any exception into an abort-and-close
' request and then pass the screen to MainForm.ScreenCriticalError.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Helpers
Imports System.Windows.Forms

Namespace SalesOrderLine_CheckIn.Editor

    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Configuration shared with the rest of the screen. It is dereferenced by every handler
        ''' below, so Fields and CustomMethods must be populated before any event reaches this
        ''' class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' Keeps the caller's Configuration reference and does nothing else, so all later state
        ''' lives on that object rather than here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Control Events"

        ''' <summary>
        ''' Runs the custom add-photo method and stores its result in the shared CustomMethodResult,
        ''' where other code can read it. A result with HasMessage true is shown in an OK box. An
        ''' exception is only logged, so the screen stays open, unlike the Enter-key handlers below.
        ''' </summary>
        Public Sub Main_AddPhotoButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddPhotoButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    ' The literal path and method name only label the log entry and have no effect
                    ' on control flow.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\BusinessLogic.vb", "Main_AddPhotoButton_Click")
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Uses the same pattern as add-photo: the custom result replaces CustomMethodResult, any
        ''' message is shown, and failures are logged without closing the screen.
        ''' </summary>
        Public Sub Main_ClearPhotoButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ClearPhotoButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\BusinessLogic.vb", "Main_ClearPhotoButton_Click")
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Opens the stored file reference directly through MainFormHelpers, with no custom method
        ''' and no Try block. Any exception from ViewItem therefore propagates to whoever raised
        ''' this event.
        ''' </summary>
        Public Sub Main_ViewPhotoButton_Click(sender As Object, e As EventArgs)
            MainFormHelpers.ViewItem(_cfg.Fields.FileRefID)
        End Sub

        ''' <summary>
        ''' Adding a stock cage follows the same path as the photo buttons: custom method, then
        ''' optional message, then log-only on failure.
        ''' </summary>
        Public Sub Main_AddStockCageButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockCageButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\BusinessLogic.vb", "Main_AddStockCageButton_Click")
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Maps the screen shortcut keys. F7 and F8 move focus from the active control, and F12 and
        ''' F11 only highlight the save or cancel button. Alt+S and Alt+C actually run the save or
        ''' cancel click handler.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                ' Select Case True runs only the first case whose condition is True, so at most
                ' one shortcut fires per key press. For example, Alt+S fails the F7, F8 and F12
                ' tests and matches the fourth case. e.Alt And ... is a Boolean And, so both the
                ' modifier and the key must match.
                Select Case True
                    Case e.KeyCode = Keys.F7 ' next
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Case e.KeyCode = Keys.F8 'previous
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Case e.KeyCode = Keys.F12 'save
                        _cfg.Fields.MainSaveButton.Highlight()
                    Case (e.Alt And e.KeyCode = Keys.S) 'save
                        ' The shortcut is honoured only when the save button's permission is
                        ' Enabled, so the keyboard cannot run a save the button itself would not
                        ' allow. The button is selected first so focus is on it. The click handler
                        ' then receives Nothing for both sender and e, so it must not rely on
                        ' either argument.
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.MainSaveButton.Select()
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    Case e.KeyCode = Keys.F11 'cancel
                        _cfg.Fields.MainCancelButton.Highlight()
                    Case (e.Alt And e.KeyCode = Keys.C) 'cancel
                        ' Applies the same Enabled-permission gate and select-then-call order as
                        ' Alt+S, this time to the cancel button.
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.MainCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                End Select
            Catch crh As Structures.ScreenDataException
                _cfg.SetAbortAndClose(crh, crh.Message, crh.ParameterText, crh.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The check sits in Finally so the critical-error path runs after either catch
                ' branch. It also runs when IsAbortAndClose is already true after normal
                ' completion.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Pressing Enter here defers to the shared CustomMethods.EnterKeyPressed. The sender is
        ''' passed on so that one custom method can tell the controls apart. Any failure aborts and
        ''' closes the screen rather than just being logged.
        ''' </summary>
        Public Sub AssetSerialNoTextBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub AssetTypeIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same Enter-key pattern: the sender identifies this combo box to the shared
        ''' custom handler.
        ''' </summary>
        Public Sub BadgeClientIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The exception-to-abort mapping here matches the other Enter-key handlers, so changing
        ''' one generally means changing all of them.
        ''' </summary>
        Public Sub CleanAtCheckInYNAnswerIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub LabelClientIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Pressing Enter on the manufacturer box reaches the same EnterKeyPressed method. Any
        ''' per-control behaviour must come from inspecting sender inside it.
        ''' </summary>
        Public Sub ManufacturerIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub ManufactureYearComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Enter on the module serial number box uses the same delegation and abort handling as the
        ''' asset serial number box.
        ''' </summary>
        Public Sub ModuleSerialNoTextBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub RepairAtCheckInYNAnswerIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' If the custom handler leaves IsAbortAndClose false and throws nothing, this handler does
        ''' nothing further.
        ''' </summary>
        Public Sub ReverseRepairYNAnswerIDComboBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This text box also routes Enter to EnterKeyPressed, unlike the stock-layer box that
        ''' follows.
        ''' </summary>
        Public Sub StockCageStockLocationNameTextBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.EnterKeyPressed(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Pressing Enter in this box calls CustomMethods.SaveButtonClick instead of
        ''' EnterKeyPressed, so it runs the custom save logic. The abort and critical-error handling
        ''' is the same as in the other Enter-key handlers.
        ''' </summary>
        Public Sub StockLayerStockLocationNameTextBox_EnterKeyPressed(sender As Object, e As EventArgs)
            Try
                _cfg.CustomMethods.SaveButtonClick(sender, e)
            Catch dex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

    End Class
End Namespace
