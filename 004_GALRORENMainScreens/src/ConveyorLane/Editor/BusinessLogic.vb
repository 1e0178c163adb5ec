' Handles keyboard shortcuts, checkbox toggles, control permissions and Save/Cancel for the
' ConveyorLane editor screen, reaching every field, the data binder, the dialog form and the
' custom methods through one shared Configuration object. Checkbox toggles mark the binder dirty
' and call Main_RefreshControlPermissions, which uses Main_IsValid to set the modal permission of
' the Save and Cancel buttons. RefreshState works separately: GetState builds a State snapshot,
' and RefreshState uses it to set state permissions on the checkboxes and their labels. Keyboard
' shortcuts call the same Save and Cancel handlers, but only when the matching button is currently
' Editable. Most handlers turn exceptions into an abort flag on the configuration and report it
' through MainForm.ScreenCriticalError in their Finally block.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Screens.Base
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Validation
Imports GALROREN.Common.BLL.Base
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.Common.Extensions
Imports GALROREN.Common.Assets
Imports RalnoRo.WinForms.Security

Namespace ConveyorLane.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, set once in the constructor; every method reads fields, binder
    ''' state and flags through it, so this class holds almost no state of its own.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Constructor "

    Public Sub New(ByVal config As Configuration)

        Me._cfg = config

    End Sub

#End Region

#Region " Variables "

#Region " State Variables "

    ''' <summary>
    ''' Written only by RefreshState; it keeps the snapshot that decided the last set of checkbox
    ''' state permissions.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#End Region

#Region " Form Functionality "

    ''' <summary>
    ''' Each shortcut exits as soon as it is handled, so at most one action runs per key press; keys
    ''' that match no branch fall through and do nothing.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            With Me._cfg

                ' F7 and F8 both call SelectNextControl from the active control and differ only in
                ' the Boolean passed.
                If e.KeyCode = Keys.F7 Then
                    'F7
                    .SelectNextControl(.Screen.ActiveControl, False)
                    Exit Sub

                ElseIf e.KeyCode = Keys.F8 Then
                    'F8
                    .SelectNextControl(.Screen.ActiveControl, True)
                    Exit Sub

                ElseIf e.KeyCode = Keys.F12 Then
                    'F12
                    .Fields.MainSaveButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    'Alt+S = Save
                    If CType(.Fields.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        ' Focus moves to the button before the handler runs, so the handler sees
                        ' the button as the active control, just as it would after a real click;
                        ' Nothing is passed for sender and e.
                        CType(.Fields.MainSaveButton, Windows.Forms.Control).Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub


                ElseIf e.KeyCode = Keys.F11 Then
                    'F11 = Cancel
                    .Fields.MainCancelButton.Highlight()
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    'Alt+C = Cancel
                    If CType(.Fields.MainCancelButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        CType(.Fields.MainCancelButton, Windows.Forms.Control).Select()
                        ' CancelButton_Click closes the dialog, so any code placed after this call
                        ' runs against a closing form.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub


                End If

            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException carries extra parameter text and a user-facing message, and
            ' both are passed on; any other exception is passed without them.
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            ' Checks the flag rather than whether this call caught anything, so an abort already
            ' flagged elsewhere on the configuration is also reported here.
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

#End Region

#Region " Form Control Routines "

    ''' <summary>
    ''' Every checkbox toggle handler follows this pattern: set IsDirty first, then refresh
    ''' permissions, because Main_RefreshControlPermissions reads IsDirty to decide whether Save can
    ''' be enabled.
    ''' </summary>
    Public Sub IsDisposalCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                ' With IsDirty now True, Save becomes Editable only if Main_IsValid passes, and
                ' Cancel switches to the "&Cancel" caption.
                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsErrorCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsForeignAssetOrUnknownCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsOtherOutputCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsOtherOwnerCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsQuarantineOrStorageCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsTriageRefubishmentCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsUnknownOwnerCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

    Public Sub IsWorkReqAtCheckInCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With Me._cfg
                Dim f As Fields = .Fields

                .DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.ToggleFieldChanged)

            End With

        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

#End Region

#Region " Form Permission Routines "

    ''' <summary>
    ''' Sets the modal permission layer for the two main buttons; RefreshState sets the separate
    ''' state layer. Example: IsDirty True but ConveyorLaneID empty gives isValid False, so Save is
    ''' Disabled; IsDirty False disables Save whatever the validity. The gridName argument is not
    ''' read here.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

        With Me._cfg

            With .Fields

                Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If (Not Me.Main_IsValid()) Then isValid = False

                ' Records the most recently seen dirty value in _lastDirtyState; nothing in this
                ' class reads it back.
                If (isDirty <> _lastDirtyState) Then
                    _lastDirtyState = isDirty
                End If

                If (isDirty) Then
                    If (isValid) Then
                        CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                    Else
                        CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                Else
                    CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' A clean form restores the button's default caption through ResetCaption; a dirty
                ' form always shows "&Cancel".
                If (Not isDirty) Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel stays Editable in both the clean and dirty cases, so the Alt+C shortcut
                ' always passes its permission check at the modal level.
                CType(.MainCancelButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

            End With

        End With

    End Sub

    ''' <summary>
    ''' The only rule checked is that ConveyorLaneID has a value; an empty ID makes the whole form
    ''' invalid, and no other field is checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        Dim isValid As Boolean = True

        With Me._cfg

            With .Fields

                If Not .ConveyorLaneID.HasValue Then
                    isValid = False
                End If

            End With

        End With

        Return isValid

    End Function

    Private _lastDirtyState As Boolean
    ''' <summary>
    ''' Builds the State from current field values: the first two arguments are opposite flags from
    ''' ConveyorLaneID.HasValue, and the last two come from ExactMatch checks of IsTHN against False
    ''' and True.
    ''' </summary>
    Protected Function GetState() As State

        With Me._cfg

            With .Fields

                Return New State(Not .ConveyorLaneID.HasValue, .ConveyorLaneID.HasValue, _
                    GeneralHelpers.ExactMatch(.IsTHN, False),
                    GeneralHelpers.ExactMatch(.IsTHN, True))

            End With

        End With

    End Function

    ''' <summary>
    ''' Works in three passes over the same controls: reset every state permission, set new state
    ''' permissions from the fresh snapshot, then apply. Resetting first stops a permission set
    ''' under an earlier State from surviving a change; applying last makes the controls show the
    ''' final result.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With Me._cfg

                With .Fields

                    ' Refreshes the snapshot before any permission is set, so every check below
                    ' sees the same field values.
                    Me._currentState = GetState()

                    CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsDisposalCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsDisposalCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsForeignAssetOrUnknownCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsForeignAssetOrUnknownCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsOtherOwnerCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsQuarantineOrStorageCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsQuarantineOrStorageCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsTriageRefubishmentCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsTriageRefubishmentCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()
                    CType(.IsUnknownOwnerCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()

                    ' When IsTHN, the disposal, foreign-asset, quarantine and triage checkboxes
                    ' and their labels become Disabled, while the two owner checkboxes keep their
                    ' reset permission.
                    If (Me._currentState.IsTHN) Then
                        CType(.IsDisposalCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsDisposalCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsForeignAssetOrUnknownCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsForeignAssetOrUnknownCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' The owner checkboxes use Readonly rather than Disabled and depend on
                    ' IsNotTHN, the opposite flag from the other checkboxes.
                    If (Me._currentState.IsNotTHN) Then
                        CType(.IsOtherOwnerCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Readonly
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsQuarantineOrStorageCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsQuarantineOrStorageCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsTriageRefubishmentCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsTHN) Then
                        CType(.IsTriageRefubishmentCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If (Me._currentState.IsNotTHN) Then
                        CType(.IsUnknownOwnerCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Readonly
                    End If


                    CType(.IsDisposalCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsDisposalCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsForeignAssetOrUnknownCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsForeignAssetOrUnknownCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsOtherOwnerCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsQuarantineOrStorageCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsQuarantineOrStorageCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsTriageRefubishmentCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsTriageRefubishmentCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    CType(.IsUnknownOwnerCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
                    ' MainSaveButton is reset and applied here but gets no state permission of its
                    ' own, so its state layer stays at whatever ResetState leaves.
                    CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                End With

            End With


        Catch ex As ScreenDataException
            Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me._cfg.SetAbortAndClose(ex)

        Finally
            If Me._cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me._cfg)
            End If

        End Try

    End Sub

#End Region

#Region " Data Binding Custom Methods "


#End Region

#Region " Save/Cancel Functionality "

    ''' <summary>
    ''' Runs only when Save is Editable and Main_PreSave returns True. After Main_Save, control then
    ''' passes through close-or-reload, Main_PostSave, and finally reset-on-save. loopResult starts
    ''' True and is never changed here, so only result decides the outcome.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim result As Boolean = True
        Dim loopResult As Boolean = True

        With Me._cfg
            With .Fields

                If (CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Editable) Then
                    If (Me._cfg.DataBinder.Main_PreSave()) Then
                        result = Me._cfg.DataBinder.Main_Save()

                        If (result) And (loopResult) Then
                            ' IsCloseOnSave takes priority over the reload branch; setting
                            ' DialogResult on a form shown with ShowDialog ends that dialog.
                            If (Me._cfg.IsCloseOnSave) Then
                                CType(Me._cfg.DialogForm, Form).DialogResult = Windows.Forms.DialogResult.OK

                            ElseIf (Not Me._cfg.IsResetOnSave) Then

                                ' Reloads the record just saved: IsInitialised is cleared and
                                ' SpawnParameters gets the current ConveyorLaneID before Refresh,
                                ' so the reload targets that ID rather than the one the screen
                                ' opened with.
                                Me._cfg.IsInitialised = False
                                Me._cfg.SpawnParameters.ConveyorLaneID = .ConveyorLaneID
                                Me._cfg.Refresh()

                            End If

                        End If


                        Try
                            ' Main_PostSave runs whether or not the save succeeded and receives
                            ' result, so a custom method can react to a failed save too.
                            Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.Main_PostSave(sender, e, result)
                            If Me._cfg.CustomMethodResult.HasMessage Then
                                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
                            End If

                        Catch ex As Exception
                            ' A failing custom method is logged and the handler exits, so the
                            ' reset-on-save step below is skipped for that click.
                            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ConveyorLane\ConveyorLane.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                            Exit Sub

                        End Try

                        If (result) And (loopResult) Then

                            ' Runs after Main_PostSave, so the custom method sees the fields
                            ' before they are reset; this check is independent of IsCloseOnSave,
                            ' and both can act on the same save.
                            If (Me._cfg.IsResetOnSave) Then

                                Me._cfg.IsInitialised = False
                                Me._cfg.Refresh()

                            End If
                        End If

                    End If

                End If

            End With

        End With

    End Sub

    ''' <summary>
    ''' Ends the dialog with DialogResult.Cancel regardless of IsDirty, with no prompt; sender and e
    ''' are not read, so the Alt+C shortcut can pass Nothing for both.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With Me._cfg
            With .Fields

                CType(Me._cfg.DialogForm, Form).DialogResult = Windows.Forms.DialogResult.Cancel
                CType(Me._cfg.DialogForm, Form).Close()

            End With
        End With

    End Sub

#Region " Toolbar Buttons "


#End Region

#End Region

End Class
End Namespace
