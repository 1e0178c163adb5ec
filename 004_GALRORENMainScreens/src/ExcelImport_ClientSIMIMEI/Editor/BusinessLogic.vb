' Drives the SIM IMEI import dialog by mapping function keys to focus moves and button actions,
' keeping the Save and Cancel permission layers in step, and running the save path.
' MainSaveButton_Click first checks that Save is enabled. Main_PreSave_Action then disables both
' buttons, runs the import through CustomMethods.Import and re-enables them only on failure. A
' successful save either closes the dialog or reinitialises the screen. Everything goes through
' the shared Configuration, including calls back into its BusinessLogic instance.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ExcelImport_ClientSIMIMEI.Editor
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base.BusinessLogic

Namespace ExcelImport_ClientSIMIMEI.Editor

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last State computed by RefreshState; nothing else in this class updates it.
        ''' </summary>
        Private _currentState As State

#Region " Init / Dispose "
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Control Events "

        ''' <summary>
        ''' F7 and F8 call SelectNextControl from the active control with False and True
        ''' respectively. F12 and F11 only highlight Save and Cancel, while Alt+S and Alt+C invoke
        ''' them, but only when that button's current permission is Enabled. Any exception marks the
        ''' screen for abort. The Finally escalates whenever the abort flag is set, including when
        ''' it was set before this call.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            _cfg.Fields.MainSaveButton.Select()
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            _cfg.Fields.MainCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' ScreenDataException carries extra parameter and user-facing text, so it is
                ' caught ahead of the general case.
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
        ''' Sets the modal permission layer: Save is Enabled only when both saveOK and saveUIEnabled
        ''' hold and Disabled otherwise, while Cancel is always Enabled.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields

                Dim saveOK As Boolean = True
                Dim saveUIEnabled As Boolean = True
                ' Static, so its value survives between calls on the same instance; it is set to
                ' follow saveOK.
                Static cancelSelect As Boolean

                If saveOK <> cancelSelect Then
                    cancelSelect = saveOK
                End If


                If saveOK AndAlso saveUIEnabled Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' isNew and isEdit are always opposites, both decided by whether ClientID has a value.
        ''' </summary>
        Protected Function GetState() As State
            Dim isNew As Boolean
            Dim isEdit As Boolean
            With _cfg.Fields
                isNew = Not .ClientID.HasValue
                isEdit = .ClientID.HasValue
            End With
            Return New State(isNew, isEdit)
        End Function

        ''' <summary>
        ''' Recomputes the state, then resets and reapplies only the Save button's permissions.
        ''' Errors get the same abort-and-close handling as KeyDown.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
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
        ''' AndAlso skips the import entirely when Save is not Enabled. After a successful import,
        ''' IsCloseOnSave sets DialogResult to OK. Otherwise, unless IsResetOnSave is set, the
        ''' screen is marked uninitialised and refreshed with the current ClientID copied into
        ''' SpawnParameters. IsResetOnSave refreshes separately without copying ClientID. For
        ''' example, with IsCloseOnSave False and IsResetOnSave True, the first branch does nothing
        ''' and the second refreshes once.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim refresh As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.BusinessLogic.Main_PreSave_Action() Then
                    If refresh Then

                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.ClientID = .ClientID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    If refresh Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' DialogResult is set to Cancel before closing, so code reading the dialog's result sees a
        ''' cancellation.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub
#End Region

#Region " Actions "
        ''' <summary>
        ''' Enables both buttons at the runtime permission layer, which is separate from the modal
        ''' layer set by Main_RefreshControlPermissions.
        ''' </summary>
        Friend Sub PostInitialise_Action()
            With _cfg.Fields
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Both buttons are disabled and applied before the import starts, so neither can be
        ''' triggered while it runs. On failure the user message is shown if there is one, and both
        ''' buttons are re-enabled. On success they stay disabled while the caller closes or
        ''' refreshes the screen.
        ''' </summary>
        Friend Function Main_PreSave_Action() As Boolean
            With _cfg.Fields

                Ralnoro.WinForms.Helpers.MousePointerHelper.ShowUIHourGlass()

                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled

                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Disabled
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .MainCancelButton.ControlPermissions.ApplyPermissionType()

                Dim importResult As ICustomMethodResult = _cfg.CustomMethods.Import()

                Ralnoro.WinForms.Helpers.MousePointerHelper.HideUIHourGlass()

                If Not importResult.Success Then
                    If importResult.HasMessage Then
                        Ralnoro.WinForms.Helpers.MessageBoxHelper.ShowOK(importResult.UserMessage, False)
                    End If

                    .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                    .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                    .MainCancelButton.ControlPermissions.ApplyPermissionType()
                End If
                Return importResult.Success
            End With
        End Function

#End Region

    End Class

End Namespace
