' Runs the client invoice query editor screen. Each field-change handler marks the shared data
' binder dirty and then recomputes the Save and Cancel button permissions. RefreshState takes a
' snapshot of whether the query is new, has a debit or credit line, or is closed, and makes inputs
' read-only to match. Saving runs in order: the binder pre-save, the custom pre-save hook, the
' binder save, a totals recalculation, and then an optional reload. Every member works through the
' Configuration passed to the constructor. Most entry points turn exceptions into the
' configuration's abort flag and then call MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures

Namespace ClientInvoiceQuery.Editor
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared configuration through which every method reaches the fields, data binder, dialog
        ''' form, custom methods and abort flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only RefreshState assigns this, so CurrentState shows the fields as they were at the
        ''' last refresh, not as they are now.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus in opposite directions, and F11 and F12 only highlight a button.
        ''' Alt+S and Alt+C also run the matching click handler, but only when that button's current
        ''' permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' MainSaveButton_Click makes the same Enabled check again, so it stays
                        ' guarded when it is reached by other routes.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch hex As ScreenDataException
                ' ScreenDataException must be caught before Exception, because the general catch
                ' would otherwise take it and lose its parameter text and user message.
                _cfg.SetAbortAndClose(hex, hex.Message, hex.ParameterText, hex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This reads the flag whether or not this call set it, so a flag that is already
                ' set also triggers the critical-error handling.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub QueryByTextTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' IsDirty must be set before the refresh, because
                    ' Main_RefreshControlPermissions reads it to decide whether Save is enabled
                    ' and what caption Cancel shows.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NotSet)

                End With
            Catch hex As ScreenDataException
                _cfg.SetAbortAndClose(hex, hex.Message, hex.ParameterText, hex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same pattern as the text-box handlers: any change of selection counts as an
        ''' edit.
        ''' </summary>
        Public Sub QueryClosedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NotSet)

                End With
            Catch hex As ScreenDataException
                _cfg.SetAbortAndClose(hex, hex.Message, hex.ParameterText, hex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub QueryClosedNotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NotSet)

                End With
            Catch hex As ScreenDataException
                _cfg.SetAbortAndClose(hex, hex.Message, hex.ParameterText, hex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub QueryNotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.NotSet)

                End With
            Catch hex As ScreenDataException
                _cfg.SetAbortAndClose(hex, hex.Message, hex.ParameterText, hex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Private _prevIsDirtyMainSaveButton As Boolean
        ''' <summary>
        ''' Save is enabled only when the binder is dirty and Main_IsValid passes. For example, a
        ''' dirty form with QueryNotesTextBox.Value of Nothing leaves Save disabled. Cancel is
        ''' always enabled, and its caption changes to "&amp;Cancel" while there are unsaved
        ''' changes.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If Not Main_IsValid() Then
                    isValid = False
                End If

                If isDirty <> _prevIsDirtyMainSaveButton Then
                    _prevIsDirtyMainSaveButton = isDirty
                End If

                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If isDirty = False Then
                    ' When the form is not dirty, the caption goes back to the button's own
                    ' default.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Requires an invoice ID and values in both the query-by and notes fields. The closed-by
        ''' and closed-notes fields are not required.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields

                If Not .ClientInvoiceID.HasValue Then
                    Return False
                ElseIf .QueryByTextTextBox.Value Is Nothing Then
                    Return False
                ElseIf .QueryNotesTextBox.Value Is Nothing Then
                    Return False
                End If

                Return True

            End With
        End Function

        Protected Function GetState() As State
            With _cfg.Fields
                ' Add and Edit both depend on ClientInvoiceQueryID having a value, so exactly one
                ' of them is true.
                Return New State(Add:=Not .ClientInvoiceQueryID.HasValue,
                                 Edit:=.ClientInvoiceQueryID.HasValue,
                                 hasDebitOrCreditLine:=GeneralHelpers.ExactMatch(Of Boolean)(.HasDebitOrCreditLine, True),
                                 isClosed:=GeneralHelpers.ExactMatch(Of Boolean)(.IsClosed, True)
                                 )
            End With
        End Function

        ''' <summary>
        ''' Clears each control's state permission, applies read-only rules for the current State,
        ''' and then applies the result to the controls.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' The rules below only ever set ReadOnly and never clear it. Without this
                    ' reset, a read-only setting from an earlier state would remain after the
                    ' state changes.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .QueryByTextTextBox.ControlPermissions.ResetState()
                    .QueryClosedByUIDComboBox.ControlPermissions.ResetState()
                    .QueryClosedNotesTextBox.ControlPermissions.ResetState()
                    .QueryNotesTextBox.ControlPermissions.ResetState()

                    ' Rules for the same control can overlap. They combine as OR: any one matching
                    ' condition makes the control read-only.
                    If _currentState.HasDebitOrCreditLine Then
                        .QueryByTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsClosed Then
                        .QueryByTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' A new query, with Add true and neither other flag set, makes only the
                    ' closed-by combo and closed notes read-only, while a closed query makes all
                    ' four inputs and Save read-only.
                    If _currentState.Add Then
                        .QueryClosedByUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsClosed Then
                        .QueryClosedByUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.Add Then
                        .QueryClosedNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsClosed Then
                        .QueryClosedNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.HasDebitOrCreditLine Then
                        .QueryNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsClosed Then
                        .QueryNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If _currentState.IsClosed Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Permissions are applied only after every rule has run, so each control
                    ' receives its combined result once.
                    .QueryByTextTextBox.ControlPermissions.ApplyPermissionType()
                    .QueryClosedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                    .QueryClosedNotesTextBox.ControlPermissions.ApplyPermissionType()
                    .QueryNotesTextBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch hex As ScreenDataException
                _cfg.SetAbortAndClose(hex, hex.Message, hex.ParameterText, hex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim [continue] As Boolean = True
            Dim postSaveRequired As Boolean = False

            With _cfg.Fields
                ' This check also covers the Alt+S path and direct calls, since both reach this
                ' handler without going through the button.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    ' If the binder pre-save returns False, the handler stops silently with no
                    ' message.
                    If _cfg.DataBinder.Main_PreSave() Then
                        Try
                            ' The result is stored on the configuration. A failed result stops the
                            ' save before Main_Save, and shows a message only if the result
                            ' carries one.
                            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                            If Not _cfg.CustomMethodResult.Success Then
                                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                                Exit Sub
                            End If
                        Catch ex As Exception
                            ' An exception from the custom hook is logged and the save is
                            ' abandoned. It does not go through the abort-and-close path.
                            MainForm.LogCustomMethodException(ex)
                            Exit Sub
                        End Try

                        Dim saveSucceeded As Boolean = _cfg.DataBinder.Main_Save()
                        If saveSucceeded Then
                            postSaveRequired = True
                        End If


                        If saveSucceeded And [continue] Then
                            ' When close-on-save is set, the dialog result is set to OK, and
                            ' neither branch below reloads the screen before PostSave.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                ' This else block is contingent on _cfg.IsCloseOnSave check...
                                _cfg.IsInitialised = False
                                ' The current ClientInvoiceQueryID is passed into the spawn
                                ' parameters before Refresh, so the reinitialised screen loads the
                                ' query that was just saved.
                                _cfg.SpawnParameters.ClientInvoiceQueryID = .ClientInvoiceQueryID
                                _cfg.Refresh()
                            End If
                        End If

                        ' PostSave runs after any close or in-place reload but before the
                        ' reset-on-save refresh. Its return value is not checked, so a failed
                        ' totals calculation does not undo the save.
                        If postSaveRequired Then _cfg.BusinessLogic.PostSave()

                        If saveSucceeded And [continue] Then
                            ' The reset refresh comes after PostSave, so totals are recalculated
                            ' before the screen is reinitialised.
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
                ' Closes with Cancel immediately, even if the form is dirty. No confirmation is
                ' asked.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        ''' <summary>
        ''' Recalculates totals for the query's invoice. It returns False on failure, logs the error
        ''' only when it is not a validation failure, and shows the user message either way.
        ''' </summary>
        Friend Function PostSave() As Boolean
            With _cfg.Fields
                Dim result As ProcResult
                Dim success As Boolean = True

                'Put here whatever code you wish to run after the main form has saved.
                result = APSV.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID)
                If result.Success = False Then
                    success = False
                    ' Validation failures are expected user errors, so they are shown but not
                    ' logged.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                Return success
            End With
        End Function

    End Class
End Namespace
