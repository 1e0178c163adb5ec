' Handles the Move Handling Unit editor's user actions: keyboard shortcuts, text edits, field
' validation, and the Save and Cancel buttons, all reached through the shared Configuration
' object. Text changes mark the DataBinder dirty and call Main_RefreshControlPermissions, which
' shows Save only when the screen is dirty and both name fields hold values. Save runs the
' DataBinder pre-save and save steps, then the custom post-save hook, and then closes or reloads
' the screen according to the Configuration's close and reset flags. The event handlers turn a
' ScreenDataException or any other exception into an abort-and-close request, which is reported
' through MainForm.ScreenCriticalError.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings

Namespace StockLocation_MoveHandlingUnit.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Holds a copy of DataBinder.IsDirty, taken on each permission refresh.
    ''' </summary>
    Private rd As Boolean 'refesh dirty

#Region " Property Delegates "

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Holds the Add/Edit mode from the last RefreshState; it is assigned through its auto-property
    ''' backing field because the property is read-only.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#End Region

#Region " Constructors "

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Methods: Public "

    ''' <summary>
    ''' F7 and F8 move focus backward and forward, and F12 and F11 only highlight Save and Cancel.
    ''' Alt+S and Alt+C run the click handlers, but only when that button's current permission is
    ''' Full, so a hidden Save cannot be triggered from the keyboard.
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
                ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        _cfg.Fields.MainSaveButton.Select()
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        _cfg.Fields.MainCancelButton.Select()
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
                    'Do not remove the line below, it is there to protect the layout of code (Incase of no screen handled key events)
            End With
        Catch csException As Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own parameter text and user message, so it is
            ' passed on in full; any other exception goes through the generic overload below.
            _cfg.SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This runs after either catch, so the critical-error screen appears whenever the
            ' abort flag ends up set.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ParentStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                ' Any keystroke counts as an edit, even one that restores the original text;
                ' nothing here clears the flag.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.FieldChange)
            End With

        Catch csException As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    Public Sub StockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.FieldChange)
            End With

        Catch csException As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' The custom validation runs only when the text differs from the value recorded at the last
    ''' ResetPrevText, so tabbing through without editing does nothing.
    ''' </summary>
    Public Sub StockLocationNameTextBox_Validated(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If .StockLocationNameTextBox.HasTextChanged Then
                    'execute code
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(sender, e)
                    ' A failure reported in the result is rethrown so the catch below closes the
                    ' screen; a plain message is only shown, and the edit is kept.
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    ' Records the current text as the new baseline. If the custom method threw,
                    ' this line is skipped and the next Validated runs the check again.
                    .StockLocationNameTextBox.ResetPrevText()
                End If
            End With

        Catch csException As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Save becomes Full only when the data is dirty and valid. For example, dirty with both names
    ''' filled gives Full, while dirty with an empty name gives Hidden. Cancel always stays Full;
    ''' its caption reads &amp;Cancel while there are unsaved edits and reverts to its default
    ''' otherwise.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields
            Dim previousIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim currentIsValid As Boolean = True

            If Not Main_IsValid() Then currentIsValid = False

            If previousIsDirty <> Me.rd Then Me.rd = previousIsDirty

            If previousIsDirty AndAlso currentIsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            If previousIsDirty Then
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
        End With


    End Sub

    ''' <summary>
    ''' The data is valid when both the parent and the stock location name boxes hold a value;
    ''' Nothing in either one fails the check.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields
            'execute code
            'Mandatory helper-validation checks
            If .ParentStockLocationNameTextBox.Value Is Nothing Then Return False
            If .StockLocationNameTextBox.Value Is Nothing Then Return False
        End With

        Return True

    End Function

#End Region

#Region " Methods: Protected "

    ''' <summary>
    ''' Add is set when no StockLocationID is loaded and Edit when one is, so exactly one flag is
    ''' true.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Not .StockLocationID.HasValue _
                                  , .StockLocationID.HasValue _
                            )

        End With

    End Function

#End Region

#Region " Methods: Friend "

    ''' <summary>
    ''' Recomputes the mode, then resets and reapplies the Save button's permissions so they match
    ''' the new state. Configuration.Refresh calls this after the permission refresh.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields
                _currentState = GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch csException As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(csException, csException.Message, csException.ParameterText, csException.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Nothing happens unless Save is Full, which also guards the Alt+S path, and nothing happens
    ''' unless PreSave returns true.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isSaveSuccessful As Boolean = True
        Dim isPostSaveSuccessful As Boolean = True

        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
            If _cfg.DataBinder.Main_PreSave Then
                'execute save code
                isSaveSuccessful = _cfg.DataBinder.Main_Save()

                ' With the default flags (close on save, no reset), a successful save sets
                ' DialogResult OK, which closes the modal dialog. Otherwise, without
                ' reset-on-save, the screen is reloaded before the post-save hook; clearing
                ' IsInitialised makes Refresh reload the controls and rerun PostInitialise.
                If isSaveSuccessful And isPostSaveSuccessful Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If

                Try
                    ' The post-save hook runs whether or not the save succeeded, and it receives
                    ' that result.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isSaveSuccessful)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    ' A failing hook is logged instead of aborting the screen, and returning here
                    ' skips the reset-on-save reload below.
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                ' With reset-on-save, the reload happens after the hook, so the hook runs before
                ' the controls are reloaded.
                If isSaveSuccessful And isPostSaveSuccessful Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel immediately, with no check for unsaved edits.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End With
    End Sub

#End Region

End Class
End Namespace
