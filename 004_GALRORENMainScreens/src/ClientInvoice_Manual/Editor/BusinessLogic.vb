' Handles the manual client invoice editor's user actions: keyboard shortcuts, edits to the client
' and PO reference fields, save and cancel. Field edits mark the data binder dirty and then
' recompute the Save and Cancel button permissions from dirtiness and validity. Save runs the
' binder's pre-save and save, recalculates invoice totals, and then either closes the dialog or
' reloads the screen through the shared Configuration. Most handlers catch any exception into the
' configuration's abort flag and report a critical screen error in their Finally block.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoice_Manual.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared configuration that gives access to the fields, the data binder, the dialog form
        ''' and this object's own registered instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Private _currentState As State
        ''' <summary>
        ''' Holds the dirty flag seen by the last permission refresh; it is only written in
        ''' Main_RefreshControlPermissions.
        ''' </summary>
        Private _IsInitialDirty As Boolean

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops, F12 and F11 highlight the
        ''' Save and Cancel buttons, and Alt+S or Alt+C run those buttons' handlers.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut only acts when the button is enabled, so Alt+S cannot save
                        ' while Save is disabled.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Calls the handler through the configuration with no sender or args;
                            ' the handler rechecks the permission before saving.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The check sits in Finally so the critical-error screen is shown after either
                ' catch branch has set the abort flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#Region " Base Control Changes "

        Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' Marking dirty before the refresh lets Save become enabled once a client is
                    ' chosen.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.General_Change)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub ClientPORefTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.General_Change)
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Control Permission Logic "

        ''' <summary>
        ''' The editor is valid only when a client is selected; the PO reference is not checked, so
        ''' an empty reference is accepted.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                If Not .ClientIDComboBox.SelectedValue.HasValue Then
                    Return False
                End If

            End With

            Return True
        End Function

        ''' <summary>
        ''' Save is enabled only when the data is both dirty and valid: dirty with no client gives
        ''' Disabled, dirty with a client gives Enabled, clean gives Disabled. Cancel is always
        ''' enabled, and its caption becomes "&amp;Cancel" only while there are unsaved changes.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty  'Disabled when not dirty.
                Dim isValid As Boolean = True                     'Disabled when not valid.

                If Not Main_IsValid() Then
                    isValid = False
                End If

                If isDirty <> _IsInitialDirty Then
                    _IsInitialDirty = isDirty
                End If

                'MainSaveButton    Disabled when not [IsDirty], Disabled when not [IsValid]
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'MainCancelButton    ResetCaption if not [IsDirty].
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            End With

        End Sub

#End Region

#Region " State "

        ''' <summary>
        ''' Add and Edit are always opposites, decided by whether the invoice already has an ID.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                Return New State(Add:=Not .ClientInvoiceID.HasValue, Edit:=.ClientInvoiceID.HasValue)
            End With

        End Function

        ''' <summary>
        ''' Stores the new state first, then resets and reapplies the Save button permission so it
        ''' reflects that state.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region " Save button "

        ''' <summary>
        ''' Saving proceeds only when Save is enabled and the binder's pre-save check returns True.
        ''' With the defaults (close on save True, reset on save False) a successful save sets
        ''' DialogResult OK, runs PostSave and does not reload. If close on save is False, the
        ''' screen reloads instead. The result of PostSave does not change this flow.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim isOK As Boolean = True
            Dim isPostSaveOK As Boolean = False

            ' Verify that the PermissionType is Enabled
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
               _cfg.DataBinder.Main_PreSave() Then

                Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
                If saveResult Then
                    isPostSaveOK = True
                End If

                If saveResult And isOK Then
                    ' Close-on-save sets DialogResult OK, which ends the modal dialog.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    End If
                End If

                If isPostSaveOK Then
                    ' Totals are recalculated only after a successful save, and before any
                    ' reload below.
                    _cfg.BusinessLogic.PostSave()
                End If
                If saveResult And isOK Then
                    ' A reload runs after PostSave, so the reloaded controls show the
                    ' recalculated totals.
                    If _cfg.IsResetOnSave OrElse Not _cfg.IsCloseOnSave Then
                        ' Clearing IsInitialised makes Refresh reload the controls from the data
                        ' binder.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End If

        End Sub

#End Region

#Region " Cancel Button "

        ''' <summary>
        ''' Cancels and closes at once, whether or not there are unsaved changes; no prompt is
        ''' shown.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub

#End Region

#Region " Post Save "

        ''' <summary>
        ''' Recalculates the invoice totals through the ClientInvoice_CalcTotals data call for the
        ''' current invoice ID. On failure it logs non-validation errors, shows the user error
        ''' message and returns False; otherwise it returns True.
        ''' </summary>
        Friend Function PostSave() As Boolean
            With _cfg.Fields
                Dim Result As GALROREN.Common.DAL.Framework.ProcResult
                Dim Success As Boolean = True

                Result = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID, False, False, Nothing, Nothing, Nothing)

                If Not Result.Success Then
                    Success = False
                    If Result.IsNotValidation Then MainForm.LogScreenProcResultError(Result)
                    MessageBoxHelper.ShowOK(Result.UserErrorMessage(Nothing, Nothing), False)
                End If

                Return Success
            End With
        End Function

#End Region


    End Class

End Namespace
