' Drives the dispatch-order import editor: keyboard shortcuts, button permissions, and the Save
' and Cancel actions. A save runs through MainSaveButton_Click, which calls Main_PreSave_Action.
' That method locks both buttons, runs the import in CustomMethods and restores the buttons if the
' import fails. Depending on the configuration's close and reset flags, the dialog result is then
' set to OK or the screen is reinitialised. KeyDown and RefreshState route any exception into the
' configuration's abort-and-close flag and report a critical error to MainForm when it is set.
Imports RalnoRo.DMS.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures

Namespace ExcelImport_DispatchOrder.Editor
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Written only by RefreshState, through the auto-property's backing field.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "Main Screen Level Events and Methods"

    ''' <summary>
    ''' Each branch exits after acting, so at most one shortcut is handled per key press.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then

                    ' F7 and F8 move focus starting from the active control, passing False and
                    ' True respectively as the second argument to SelectNextControl.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    'ReSharper disable once RedundantJumpStatement
                    Exit Sub
                ElseIf e.KeyCode = Keys.F8 Then

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    'ReSharper disable once RedundantJumpStatement
                    Exit Sub
                ElseIf e.KeyCode = Keys.F12 Then ' Default Button Save

                    ' F12 and F11 only highlight their buttons; they do not save or cancel.
                    _cfg.Fields.MainSaveButton.Highlight()
                    'ReSharper disable once RedundantJumpStatement
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.S Then ' Alt+S = Save

                    ' Because = binds tighter than And, the condition above reads as e.Alt And
                    ' (KeyCode = S). The save runs only when the Save button currently has
                    ' ReadWrite permission, and the button gets focus first.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                    'ReSharper disable once RedundantJumpStatement
                    Exit Sub

                ElseIf e.KeyCode = Keys.F11 Then ' Close Button Cancel

                    _cfg.Fields.MainCancelButton.Highlight()
                    'ReSharper disable once RedundantJumpStatement
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then ' Alt+C = Cancel

                    ' Alt+C cancels only when the Cancel button currently has ReadWrite
                    ' permission.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    'ReSharper disable once RedundantJumpStatement
                    Exit Sub
                End If
            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message on to the abort
            ' record; any other exception is recorded alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs after either catch: once the abort flag is set, the screen is reported to
            ' MainForm as a critical error.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Sets modal permissions for both buttons; neither the interaction type nor the grid name is
    ''' read here.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            Dim isMainControlPermissions As Boolean = True
            Dim hasGridWritePermission As Boolean = True
            Static previousMainControlPermissions As Boolean

            If isMainControlPermissions <> previousMainControlPermissions Then
                previousMainControlPermissions = isMainControlPermissions
            End If

            ' Both locals start as True, so this condition holds and Save gets ReadWrite modal
            ' permission; Cancel gets ReadWrite unconditionally below.
            If (isMainControlPermissions AndAlso hasGridWritePermission <> False) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite

        End With

    End Sub

    Protected Function GetState() As State

        With _cfg.Fields

            ' The first argument is True when no DispatchOrderID is set and the second when one
            ' is, so exactly one of them is True.
            Return New State(.DispatchOrderID Is Nothing, .DispatchOrderID IsNot Nothing)

        End With

    End Function

    Public Sub RefreshState()

        Try
            With _cfg.Fields
                ' Refreshes CurrentState from the current DispatchOrderID, then resets and
                ' reapplies the Save button's permission state, in that order.
                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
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
    ''' Neither sender nor e is read, so KeyDown can call this with Nothing for both.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim isSingle = True
        Dim performAutoNext = isSingle

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If _cfg.BusinessLogic.Main_PreSave_Action() Then
                    Dim autoNext = 1
                    ' performAutoNext is True and autoNext is 1, so (1 And 1) = 1 is nonzero and
                    ' this check passes, as does the matching one below.
                    If (autoNext And (If(performAutoNext, 1, 0))) <> 0 Then
                        ' Close-on-save sets the dialog result to OK. Otherwise, unless
                        ' reset-on-save is set, the screen is reinitialised with SpawnParameters
                        ' carrying the same DispatchOrderID.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf _cfg.IsResetOnSave <> True Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.DispatchOrderID = .DispatchOrderID
                            _cfg.Refresh()
                        End If
                    End If

                    'ReSharper disable once InvertIf
                    If (autoNext And (If(performAutoNext, 1, 0))) <> 0 Then
                        ' Reset-on-save reinitialises without copying DispatchOrderID into
                        ' SpawnParameters. If the close and reset flags are both set, the OK
                        ' result is set above and this refresh still runs.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If
        End With

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The Cancel result is set before Close, so the dialog reports Cancel rather than OK.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

#End Region

#Region "Main Private and Protected Methods"

    ''' <summary>
    ''' Only sets the runtime permission types and calls no ApplyPermissionType, unlike
    ''' Main_PreSave_Action, which applies its changes immediately.
    ''' </summary>
    Friend Sub PostInitialise_Action()
        With _cfg.Fields
            .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
            .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
        End With
    End Sub

    Friend Function Main_PreSave_Action() As Boolean

        With _cfg.Fields

            ' Both buttons drop to runtime None and the change is applied at once, so they are
            ' locked while the import runs. Import pumps UI messages through Application.DoEvents
            ' while it works.
            MousePointerHelper.ShowUIHourGlass()

            .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.None
            .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.None
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainCancelButton.ControlPermissions.ApplyPermissionType()

            Dim result As ICustomMethodResult = _cfg.CustomMethods.Import

            MousePointerHelper.HideUIHourGlass()

            ' On failure the message is shown if there is one, and both buttons are restored to
            ' ReadWrite and applied. On success they stay at None, because the caller then sets
            ' the OK result or reinitialises the screen.
            If Not result.Success Then
                If result.HasMessage Then
                    MessageBoxHelper.ShowOK(result.UserMessage)
                End If
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()
            End If

            Return result.Success

        End With

    End Function

#End Region

End Class

End Namespace
