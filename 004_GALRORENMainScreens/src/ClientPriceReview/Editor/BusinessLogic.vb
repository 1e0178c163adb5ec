' Drives a client price review editor dialog by handling its keyboard shortcuts, field-change
' events, validation, permission refreshes and the save, cancel and delete actions. All shared
' state comes through the Configuration passed to the constructor, whose Fields, DataBinder,
' DialogForm and flags are read and written here. Each field-change handler sets the binder's
' dirty flag and then calls Main_RefreshControlPermissions, which asks Main_IsValid whether Save
' may be enabled. RefreshState must run before CurrentState is read: it picks new or edit mode
' from whether ClientPriceReviewID is set and locks the four input fields in edit mode. Handler
' failures go to SetAbortAndClose, and MainForm.ScreenCriticalError runs whenever the abort flag
' is set.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms


Namespace ClientPriceReview.Editor

Public Class BusinessLogic

    '/// <summary>
    '/// Shared field for the current configuration info
    '/// </summary>
    Private ReadOnly _cfg As Configuration

    '/// <summary>
    '/// current control state of the form at the point of this event
    '/// </summary>
    Private _currentState As State

    ''' <summary>
    ''' Provides access to the current UI State
    ''' </summary>
    ''' <returns></returns>
    Friend ReadOnly Property CurrentState() As State
        Get
            ' Holds whatever the last RefreshState call stored from GetState; before the first
            ' RefreshState it is only the field's default.
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' The configuration is kept for the object's lifetime, and every member reaches the screen
    ''' through it.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Keys are tested in a fixed order and the first match returns. F7 and F8 call
    ''' SelectNextControl from the active control with False and True. F12 and F11 only highlight
    ''' the Save and Cancel buttons, while Alt+S and Alt+C actually run their click handlers.
    ''' Unmatched keys fall through with no effect.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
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
                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Return
                End If
                ' Alt+S is consumed even when Save is not ReadWrite, so the key does nothing
                ' further in that case.
                If e.Alt = True And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                        .Fields.MainSaveButton.Select()
                        ' Both handlers are called with Nothing for sender and args, which works
                        ' because neither reads them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Return
                End If
                If e.Alt = True And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If
            End With

        Catch oEx As Common.Structures.ScreenDataException
            ' A ScreenDataException passes its parameter text and user message on, while any other
            ' exception is passed alone.
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The check reads the abort flag rather than whether this call threw, so a flag
            ' already set elsewhere also triggers the critical-error path.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try
    End Sub


    ''' <summary>
    ''' Any selection change sets IsDirty to True, even one that restores the original value, and
    ''' nothing here clears it. After a change, Save depends only on validity.
    ''' </summary>
    Public Sub ClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            Dim fld As Fields = _cfg.Fields

            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ChangeFocus)
        Catch oEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as the client combo handler: a date change marks the record dirty and
    ''' recomputes button permissions.
    ''' </summary>
    Public Sub NextPriceReviewDueDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            Dim fld As Fields = _cfg.Fields

            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ChangeFocus)
        Catch oEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try

    End Sub
    ''' <summary>
    ''' Notes edits mark the record dirty like the other fields, though Main_IsValid never checks
    ''' the notes text.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            Dim fld As Fields = _cfg.Fields

            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ChangeFocus)
        Catch oEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try

    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern for the reviewer selection.
    ''' </summary>
    Public Sub PriceReviewCompletedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            Dim fld As Fields = _cfg.Fields

            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ChangeFocus)
        Catch oEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try

    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern for the review date.
    ''' </summary>
    Public Sub PriceReviewDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            Dim fld As Fields = _cfg.Fields

            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ChangeFocus)
        Catch oEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try

    End Sub
    ''' <summary>
    ''' Save becomes ReadWrite only when the binder is dirty and all required fields are filled;
    ''' otherwise it is Blanked. For example, a new record with a client chosen but the review date
    ''' empty gives changed=True and valid=False, so Save is Blanked. Cancel is always ReadWrite,
    ''' and Delete follows whether the record has an ID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        Dim fld As Fields = _cfg.Fields
        Dim changed As Boolean = _cfg.DataBinder.IsDirty
        Dim valid As Boolean = True
        Static wasChanged As Boolean

        If Main_IsValid() = False Then
            valid = False
        End If

        If changed <> wasChanged Then
            wasChanged = changed
        End If

        If changed AndAlso valid Then
            fld.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
        Else
            fld.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Blanked
        End If


        ' An unchanged record gets the button's reset caption, while a dirty one shows "&Cancel"
        ' with Alt+C as its mnemonic, matching the KeyDown shortcut.
        If changed = False Then
            fld.MainCancelButton.ResetCaption()
        Else
            fld.MainCancelButton.Caption = "&Cancel"
        End If

        fld.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite

        'The code below is used in lieu of a user-editable ModalPermissionType.
        If fld.ClientPriceReviewID Is Nothing Then
            ' A record with no ID has not been saved yet, so there is nothing to delete and the
            ' button is blanked.
            fld.MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Blanked
        Else
            fld.MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
        End If


    End Sub

    ''' <summary>
    ''' Checks return at the first missing value. The client, next due date, reviewer and review
    ''' date must all be non-Nothing, and notes are optional.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        Dim fld As Fields = _cfg.Fields

        If fld.ClientIDComboBox.SelectedValue Is Nothing Then Return False

        If fld.NextPriceReviewDueDateDatePicker.Value Is Nothing Then Return False

        If fld.PriceReviewCompletedByUIDComboBox.SelectedValue Is Nothing Then Return False

        If fld.PriceReviewDateDatePicker.Value Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The two flags are complementary, so exactly one is True. RefreshState reads only the Edit
    ''' member.
    ''' </summary>
    Protected Function GetState() As State
        Dim fld As Fields = _cfg.Fields
        Return New State(fld.ClientPriceReviewID Is Nothing,
                         fld.ClientPriceReviewID IsNot Nothing)
    End Function

    ''' <summary>
    ''' The order matters here. The state is computed first, then each control's permissions are
    ''' reset, then the edit lock is layered on, and finally the results are applied to the
    ''' controls. The Cancel button is neither reset nor applied here; its permission is set only by
    ''' Main_RefreshControlPermissions.
    ''' </summary>
    Public Sub RefreshState()
        Try
            Dim fld As Fields = _cfg.Fields

            ''' <warning>
            ''' This MUST be called to identify the current state before referencing CurrentState 
            _currentState = GetState()

            ''' <comment>
            ''' reset permission types for all collection controls except grids unless otherwise documented
            '''
            fld.MainSaveButton.ControlPermissions.ResetState()
            fld.MainDeleteButton.ControlPermissions.ResetState()
            fld.ClientIDComboBox.ControlPermissions.ResetState()
            fld.NextPriceReviewDueDateDatePicker.ControlPermissions.ResetState()
            fld.PriceReviewCompletedByUIDComboBox.ControlPermissions.ResetState()
            fld.PriceReviewDateDatePicker.ControlPermissions.ResetState()
            ' Field State Permissions

            If _currentState.Edit Then
                'Record is in Edit State
                fld.ClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Locked
            End If
            ' This and the neighbouring checks test the same condition. In edit mode all four
            ' input fields become Locked, so a saved review's values cannot be changed, while a
            ' new record keeps the permissions from the reset.
            If _currentState.Edit Then
                'Record is in Edit State
                fld.NextPriceReviewDueDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Locked
            End If
            If _currentState.Edit Then
                'Record is in Edit State
                fld.PriceReviewCompletedByUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Locked
            End If
            If _currentState.Edit Then
                'Record is in Edit State
                fld.PriceReviewDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Locked
            End If

            ''' <comment>
            ''' These will be reapplied to their calculated values on publish
            fld.ClientIDComboBox.ControlPermissions.ApplyPermissionType()
            fld.NextPriceReviewDueDateDatePicker.ControlPermissions.ApplyPermissionType()
            fld.PriceReviewCompletedByUIDComboBox.ControlPermissions.ApplyPermissionType()
            fld.PriceReviewDateDatePicker.ControlPermissions.ApplyPermissionType()

            ''' <comment>
            ''' Main Screen Button Section
            fld.MainSaveButton.ControlPermissions.ApplyPermissionType()
            ' Save and Delete are reset and applied here, but their modal permissions are set
            ' separately in Main_RefreshControlPermissions.
            fld.MainDeleteButton.ControlPermissions.ApplyPermissionType()

        Catch oEx As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(oEx, oEx.Message, oEx.ParameterText, oEx.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(DirectCast(_cfg, Base.Configuration))

        End Try
    End Sub

    ''' <summary>
    ''' The method returns silently unless Save is ReadWrite, which also guards the Alt+S path.
    ''' Main_Save runs only if Main_PreSave returns True. Because publish is always True, the result
    ''' depends on saved and the configuration flags: IsCloseOnSave sets an OK result, IsResetOnSave
    ''' False reloads with the saved ID, and IsResetOnSave True reloads without it.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim publish As Boolean = True
        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.ReadWrite Then Return

            If _cfg.DataBinder.Main_PreSave Then
                Dim saved As Boolean = _cfg.DataBinder.Main_Save
                If saved = True And publish Then
                    If _cfg.IsCloseOnSave = True Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf _cfg.IsResetOnSave = False Then
                        _cfg.IsInitialised = False
                        ''' <comment>
                        ''' Assign all the IDs to _spawnParameters variable:
                        ''' </comment>
                        _cfg.SpawnParameters.ClientPriceReviewID = .ClientPriceReviewID
                        ' The ID is copied into SpawnParameters before Refresh runs with
                        ' IsInitialised cleared, so the refreshed screen receives the just-saved
                        ' record's ID.
                        _cfg.Refresh()
                    End If
                End If

                ' This If is separate from the one above, so with IsCloseOnSave and IsResetOnSave
                ' both True, the OK result is set and a refresh still runs.
                If saved And publish AndAlso _cfg.IsResetOnSave = True Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' No dirty check or prompt is made, so unsaved edits are discarded when the dialog closes with
    ''' a Cancel result.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    ''' <summary>
    ''' Only a Yes answer proceeds. If Delete returns False, the dialog result is left unchanged.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            If Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then Return

            If _cfg.DataBinder.Delete Then
                _cfg.DialogForm.DialogResult = DialogResult.OK
            End If
        End With
    End Sub
End Class

' BusinessLogic
End Namespace
