' Runs the editor dialog for one failure category record: keyboard shortcuts, change tracking,
' enabling of buttons and checkboxes, and the save, cancel and delete actions. The name,
' description, code and checkbox change handlers mark the data binder dirty and then recompute
' button permissions through Main_RefreshControlPermissions, which asks Main_IsValid whether the
' record can be saved. RefreshState builds a State from the current fields and applies state-level
' permissions to the save and delete buttons and the two paint-repair checkboxes. All shared data
' lives in the Configuration given to the constructor. Most handlers send errors to
' SetAbortAndClose and then raise a critical screen error from their Finally block.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures.EmailBuilder
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Data
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace FailureCategory.Editor
    Public Class BusinessLogic
        ''' <summary>
        ''' Gives access to the fields, data binder, dialog form, spawn parameters and abort flags;
        ''' every method works through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigned only by RefreshState, so CurrentState stays Nothing until RefreshState has run
        ''' once.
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
        ''' F7 and F8 move focus from the active control, passing False and True respectively; F12
        ''' and F11 only highlight the save and cancel buttons. Alt+S and Alt+C run the matching
        ''' click handler, but only when that button is currently Enabled.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If (e.KeyCode = Keys.F7) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf (e.KeyCode = Keys.F8) Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf (e.KeyCode = Keys.F12) Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        ' With this check, the shortcut obeys the same permission as the button; a
                        ' disabled save button makes Alt+S do nothing.
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf (e.KeyCode = Keys.F11) Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            ' Cancel closes the dialog straight away, even when there are unsaved
                            ' edits.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException also supplies its parameter text and user-facing message;
                ' any other exception is passed on alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs after either catch, so any handled error becomes a critical screen
                ' error. A flag that was already set also triggers it here.
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Reads the cleaning-check flag of the selected service item type from the cached
        ''' ServiceItemType entry, passing True as the second argument of GetSingleValue. This
        ''' handler neither marks the record dirty nor refreshes permissions. IsCleaningCheck only
        ''' affects the paint-repair checkboxes once RefreshState runs again, because GetState reads
        ''' it there.
        ''' </summary>
        Sub ServiceItemTypeID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If (.ServiceItemTypeID.HasValue) Then
                        .IsCleaningCheck = CType(APSV.DataLayer.ServiceItemType.Get(.ServiceItemTypeID), CacheItem).GetSingleValue(Of Boolean)(DAL.Silos.ServiceItemType.Fields.ISCLEANINGCHECK, True)
                    Else
                        ' With no type selected, the record counts as not a cleaning check, so the
                        ' next RefreshState makes both paint-repair checkboxes read-only.
                        .IsCleaningCheck = False
                    End If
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
        ''' <summary>
        ''' IsDirty is set to True on every change without comparing against the loaded value, so
        ''' typing back the original text still leaves the record dirty. The same pattern repeats in
        ''' the handlers below.
        ''' </summary>
        Sub FailureCategoryDescTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        Sub FailureCategoryNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        Sub FailureCodeTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        Sub IsInvoiceAsMajorRepairCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        Sub IsInvoiceAsPaintRepairBossCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        Sub IsInvoiceAsPaintRepairCannisterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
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
        ''' <summary>
        ''' Sets only the modal permission level. Save is enabled only when the record is both dirty
        ''' and valid. For example, a new record whose name is filled but whose code Value is
        ''' Nothing keeps Save disabled. Cancel is always enabled. Its caption becomes "&amp;Cancel"
        ''' while dirty and is reset otherwise. Delete is enabled only for a record that already has
        ''' a FailureCategoryID.
        ''' </summary>
        Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Static cachedIsDirty As Boolean
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True
                If Not (Main_IsValid()) Then
                    isValid = False
                End If
                If (isDirty <> cachedIsDirty) Then
                    cachedIsDirty = isDirty
                End If
                ' isValid <> False is simply isValid.
                If (isDirty AndAlso isValid <> False) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
                If Not (isDirty) Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                If (.FailureCategoryID.HasValue) Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
            End With
        End Sub
        ''' <summary>
        ''' A record is valid when a service item type is selected and the name and code values are
        ''' not Nothing. The description and the checkboxes are not checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If Not (.ServiceItemTypeID.HasValue) Then
                    Return False
                End If
                If (.FailureCategoryNameTextBox.Value Is Nothing) Then
                    Return False
                End If
                If (.FailureCodeTextBox.Value Is Nothing) Then
                    Return False
                End If
                Return True
            End With
        End Function
        ''' <summary>
        ''' isNew and isExisting are always opposites, both derived from FailureCategoryID.
        ''' isNotCleaningCheck uses GeneralHelpers.ExactMatch against False rather than a plain
        ''' negation.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Dim isNew As Boolean = Not (.FailureCategoryID.HasValue)
                Dim isExisting As Boolean = .FailureCategoryID.HasValue
                Dim isNotCleaningCheck As Boolean = GeneralHelpers.ExactMatch(.IsCleaningCheck, False)
                Return New State(isNew, isExisting, isNotCleaningCheck)
            End With
        End Function
        Sub RefreshState()
            Try
                With _cfg.Fields
                    Me._currentState = GetState()
                    ' Each state permission is reset first so that a ReadOnly value from an
                    ' earlier call does not remain after the type changes to a cleaning check.
                    ' Save and Delete are reset and reapplied without a new state value.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.ResetState()
                    .IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.ResetState()
                    If (_currentState.IsNotCleaningCheck) Then
                        .IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If (_currentState.IsNotCleaningCheck) Then
                        .IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    ' Apply is called only after every state permission has been set, so each
                    ' control picks up its combined modal and state permission in one step.
                    .IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.ApplyPermissionType()
                    .IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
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
        ''' <summary>
        ''' result is never changed from True, so the outcome depends only on success.
        ''' </summary>
        Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim result As Boolean = True
            With _cfg.Fields
                ' OrElse short-circuits, so Main_PreSave runs only when Save is enabled; a False
                ' from PreSave cancels the save without calling Main_Save.
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled OrElse _cfg.DataBinder.Main_PreSave() = False) Then Exit Sub
                Dim success As Boolean = _cfg.DataBinder.Main_Save()
                If (success And result) Then
                    ' Close-on-save ends the dialog with OK. Otherwise, unless reset-on-save is
                    ' set, the screen is marked uninitialised and refreshed with the ID the fields
                    ' hold after saving, so the same record is reloaded.
                    If (_cfg.IsCloseOnSave) Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not (_cfg.IsResetOnSave) Then
                        _cfg.IsInitialised = False
                        _cfg.SpawnParameters.FailureCategoryID = .FailureCategoryID
                        _cfg.Refresh()
                    End If
                End If
                ' This check is separate from the one above, so when both close-on-save and
                ' reset-on-save are set, the dialog result is set to OK and the screen is also
                ' refreshed.
                If (success And result) Then
                    If (_cfg.IsResetOnSave) Then
                        ' IsInitialised is cleared before Refresh, and no ID is copied into
                        ' SpawnParameters here, unlike the branch above.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub
        ''' <summary>
        ''' No dirty check or confirmation: the dialog result is set to Cancel and the form is
        ''' closed at once.
        ''' </summary>
        Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub
        ''' <summary>
        ''' The result is set to OK only when the user confirms and Delete returns True. If the user
        ''' declines or the delete fails, the dialog result is left unchanged.
        ''' </summary>
        Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim r As DialogResult
                r = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
                If (r = DialogResult.Yes) Then
                    If (_cfg.DataBinder.Delete()) Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub
    End Class
End Namespace
