' Handles user input for the cage-layer completion dialog: keyboard shortcuts, edits in the two
' location-name boxes, and the Save and Cancel buttons. An edit marks the shared DataBinder dirty
' and recomputes which buttons are usable. Save runs CustomMethods.Main_Save and then either
' closes the dialog or re-initialises and refreshes the screen, depending on the flags held by
' Configuration. The key and text handlers report failures through Configuration.SetAbortAndClose,
' and then MainForm.ScreenCriticalError, so all screen state lives on the Configuration rather
' than here.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Managers
Imports RalnoRo.WinForms.Instances
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DTO
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_Complete.Editor

Public Class BusinessLogic

    ''' <summary>
    ''' Owning screen configuration, which gives access to Fields, DataBinder, CustomMethods and the
    ''' dialog form.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' F7 moves focus back and F8 forward through tab stops, wrapping at the ends. F11 and F12 only
    ''' highlight Cancel and Save. Alt+C and Alt+S act only when the button currently has Write
    ''' permission, so a denied Save cannot be triggered from the keyboard.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' Runs after either catch, so a failure recorded by SetAbortAndClose is escalated to
            ' the main form.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Any edit to the cage name marks the screen dirty and recomputes the Save and Cancel state,
    ''' so Save becomes usable once both names are set.
    ''' </summary>
    Public Sub StockCageStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Same as the cage handler: both box values must be non-Nothing for Save to get Write.
    ''' </summary>
    Public Sub StockLayerStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Leave)
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    Dim _IsValid As Boolean
    ''' <summary>
    ''' Button state is computed from DataBinder.IsDirty and Main_IsValid. Save gets Write only when
    ''' both are true: for example, a dirty screen with cage and layer set gives Write, while a
    ''' freshly loaded screen gives Deny because RefreshControls cleared IsDirty. Cancel is always
    ''' Write; while there are unsaved edits its caption is &amp;Cancel, and otherwise it is reset
    ''' to its default.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields
            ' Execute this regardless and before any decision to use it
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True
            If Main_IsValid() = False Then
                isValid = False
            End If

            If isDirty <> _IsValid Then
                _IsValid = isDirty
            End If

            If isDirty AndAlso isValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If

            If isDirty = False Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        End With

    End Sub

    ''' <summary>
    ''' Valid only when neither text box value is Nothing; a Nothing layer value returns False and
    ''' keeps Save denied.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If .StockCageStockLocationNameTextBox.Value Is Nothing Then
                Return False
            End If
            If .StockLayerStockLocationNameTextBox.Value Is Nothing Then
                Return False
            End If
        End With
        Return True

    End Function

    ''' <summary>
    ''' Saves only when Save has Write permission and DataBinder.Main_PreSave passes, because both
    ''' Alt+S and the layer box's Enter handler reach this method.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim isSaved As Boolean = True
        Dim isClosed As Boolean = True

        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso
            _cfg.DataBinder.Main_PreSave() = True Then

            Try
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
                isSaved = _cfg.CustomMethodResult.Success
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' With the defaults (IsCloseOnSave True, IsResetOnSave False), a successful save sets
            ' DialogResult OK, which closes the dialog when it is shown modally. When both flags
            ' are False, the screen is instead re-initialised and reloaded from SpawnParameters.
            If isSaved = True And isClosed = True Then
                If _cfg.IsCloseOnSave = True Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                ElseIf _cfg.IsResetOnSave = False Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            ' Separately from the close branch, IsResetOnSave True also forces a full
            ' re-initialise and refresh.
            If isSaved = True And isClosed = True Then
                If _cfg.IsResetOnSave = True Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes whether or not there are unsaved edits, returning DialogResult.Cancel to the caller.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub

End Class

End Namespace
