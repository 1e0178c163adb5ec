' Runs the import dialog's behaviour: keyboard shortcuts, button permissions, the save and cancel
' clicks, and the pre-save step that performs the import. Configuration owns one instance and
' calls PostInitialise_Action, Main_RefreshControlPermissions and RefreshState from its Refresh,
' in that order, while Controller routes the two button clicks here. A save click runs
' Main_PreSave_Action, which disables both buttons, calls CustomMethods.Import and re-enables them
' only on failure. On success the dialog closes or refreshes according to the Configuration editor
' settings. Failures in key handling and state refresh set the abort flag and are reported through
' MainForm.ScreenCriticalError.
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Grids.BaseGrids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports GALROREN.Common.User
Imports GALROREN.Main.Screens.Export_DUMToCNAndWAC.Editor

Namespace ExcelImport_UndoRepatAssetAction.Editor

    Public Class BusinessLogic

#Region " Supporting Types "

#End Region

#Region " Fields "

        ''' <summary>
        ''' Shared hub for the screen's fields, dialog form, other components and abort flags;
        ''' assigned once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Recomputed by RefreshState on every Configuration.Refresh; before the first refresh it
        ''' is the default State with both flags False.
        ''' </summary>
        Private _currentState As State
#End Region

#Region " Properties "

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region " Methods " 'Screen, Main

        ''' <summary>
        ''' F7 and F8 move focus backwards and forwards through tab stops, and F12 and F11 highlight
        ''' Save and Cancel. Alt+S and Alt+C call the click handlers directly, but only while that
        ''' button's current permission is Edit, so a button disabled during an import cannot be
        ''' triggered from the keyboard.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            ' Nothing is passed for sender and event arguments because neither
                            ' handler reads them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its own parameter text and user message; any
                ' other exception aborts with defaults.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' The error is reported only when the abort flag is set.
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''~~ Generated Code

        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Called from every Refresh. Both local flags are True, so the save button's modal
            ' permission is set to Edit, and the cancel button always gets Edit.
            Static _Initialised As Boolean
            Dim fields As Fields = _cfg.Fields
            Dim TrueVal As Boolean = True
            Dim User_Can_Use_ExcelImport_UndoRepatAssetAction As Boolean = True

            'Using declaration for required structures
            If TrueVal <> _Initialised Then _Initialised = TrueVal

            'Using declaration for required tables 

            If TrueVal AndAlso User_Can_Use_ExcelImport_UndoRepatAssetAction <> False Then
                fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
            Else
                fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
            End If

            fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            fields = Nothing
        End Sub
        ''' <summary>
        ''' Add when no ClientID is held and Edit when one is, so exactly one of the two flags is
        ''' True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Add:=Not .ClientID.HasValue, Edit:=.ClientID.HasValue)
            End With
        End Function

        ''' <summary>
        ''' Stores the new State, then resets and reapplies the save button's permissions so the
        ''' permission changes made earlier in the same refresh show on the control.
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
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub
        ''~~ END Generated Code '~~'

#End Region

#Region " Methods " 'Controls, Main

        ''' <summary>
        ''' Acts only while Save has Edit permission and the import succeeds. PostSave_CloseScreen
        ''' is 1 and formValid is True (-1 as an integer), so 1 And -1 gives 1 and both blocks below
        ''' are entered. With the default settings (close on save True, reset on save False), the
        ''' dialog result becomes OK and the modal dialog closes.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim formValid As Boolean = True

            'Call external Custom Function Pre Save routine
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                    If (_cfg.BusinessLogic.Main_PreSave_Action = True) Then
                        Const PostSave_CloseScreen As Integer = 1

                        Dim PostSaveAction As Integer = PostSave_CloseScreen

                        If (PostSave_CloseScreen And formValid) <> 0 Then
                            If _cfg.IsCloseOnSave Then
                                CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    _cfg.IsInitialised = False
                                    ' RefreshControls reloads ClientID from the spawn parameters
                                    ' whenever IsInitialised is False, so the current ClientID is
                                    ' copied there first to keep it.
                                    _cfg.SpawnParameters.ClientID = .ClientID
                                    _cfg.Refresh()
                                End If

                            End If
                        End If

                        If (PostSaveAction And formValid) <> 0 Then
                            If _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised makes this Refresh restore the spawn
                                ' values and run PostInitialise_Action again, which re-enables
                                ' both buttons.
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If

                        End If
                    End If

                End If
            End With

        End Sub


        ''' <summary>
        ''' DialogResult is set before Close so that the caller sees Cancel as the outcome.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
                CType(_cfg.DialogForm, Form).Close()
            End With
        End Sub
#End Region

#Region " Methods " 'Event_Handlers, Main

        ''~~ Generated Code
        Friend Sub PostInitialise_Action()

            ' Refresh calls this only while the screen is not yet initialised, so both buttons
            ' start enabled after the first load and after any reset.
            With _cfg.Fields
                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Edit
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Edit
            End With
        End Sub
        ''' <summary>
        ''' Returns the import result's Success flag. Both buttons are denied and shown disabled
        ''' before the import so they cannot be clicked while it runs. They return to Edit only on
        ''' failure, after the result's message is shown if it has one. On success they stay
        ''' disabled, and MainSaveButton_Click then closes or refreshes the screen.
        ''' </summary>
        Friend Function Main_PreSave_Action() As Boolean

            With _cfg.Fields

                Dim LoadProcessMessage As ICustomMethodResult

                MousePointerHelper.ShowUIHourGlass()

                .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.AccessDenied
                .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.AccessDenied

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainCancelButton.ControlPermissions.ApplyPermissionType()

                'Call Custom Functions
                LoadProcessMessage = _cfg.CustomMethods.Import()

                MousePointerHelper.HideUIHourGlass()

                If Not LoadProcessMessage.Success Then
                    If LoadProcessMessage.HasMessage Then
                        MessageBoxHelper.ShowOK(LoadProcessMessage.UserMessage, False)
                    End If

                    .MainSaveButton.ControlPermissions.RuntimePermissionType = PermissionType.Edit
                    .MainCancelButton.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainCancelButton.ControlPermissions.ApplyPermissionType()
                End If

                Main_PreSave_Action = LoadProcessMessage.Success
            End With
        End Function


        ''~~ END Generated Code '~~'

#End Region

#Region " Methods "

#End Region

#Region " Utility Methods "

#End Region

    End Class


End Namespace
