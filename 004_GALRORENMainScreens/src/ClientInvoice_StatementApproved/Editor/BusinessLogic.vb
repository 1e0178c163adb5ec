' Handles the events of an editor screen that records approval of a client invoice statement:
' approval method, notes, dropped files and the approving contact, then saving. Each edit handler
' marks the data binder dirty and calls Main_RefreshControlPermissions, which enables Save only
' when the screen is dirty and Main_IsValid passes. Changing the invoice looks up its client, and
' changing the client reloads the contact combo box from the data layer. Saving runs the binder's
' pre-save, a confirmation prompt, the custom save method and then a totals recalculation in
' PostSave, before the screen is closed, refreshed or reset. The change handlers and RefreshState
' report failures through SetAbortAndClose and then ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace ClientInvoice_StatementApproved.Editor

Public Class BusinessLogic

#Region "Configuration"

  ''' <summary>
  ''' Shared screen context: fields, data binder, custom methods, dialog form and the abort flags
  ''' are all reached through this one object, which every handler reads and writes.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Standard Methods"

  'Main: ClickActions, Changed Events, SelectedValueChanged Events, DragDrop
  Public Sub Main_ClearListBoxButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      'Input/Output entities are available as properties
      'eg: ScreenAbstract, EventArgs, sender

      Try
        ' Clearing the unbound file list is delegated to the custom method layer; any message it
        ' returns is shown, and an exception is only logged, so the screen stays open.
        _cfg.CustomMethodResult = _cfg.CustomMethods.ClearUnboundList(sender, e)
        If _cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
      End Try

    End With

  End Sub

  ''' <summary>
  ''' F7 and F8 move focus backward and forward through the controls. F12 and F11 only highlight
  ''' Save and Cancel, while Alt+S and Alt+C actually run them, and only when that button's current
  ''' permission is EDIT. Passing Nothing works because neither click handler reads its arguments.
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
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.EDIT Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.EDIT Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' The Finally runs whether or not a catch fired, so an abort flagged by either catch, or one
      ' already set earlier, escalates to critical-error handling.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub ClientInvoiceID_TextChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields
        ' Looks up the client that owns the selected invoice, and clears the client when no
        ' invoice is selected. Example: invoice 42 belonging to client 7 sets ClientID to 7.
        .ClientID = If(.ClientInvoiceID.HasValue, APSV.DataLayer.ClientInvoice.Get(.ClientInvoiceID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.CLIENTID, True), Nothing)
        ' The client handler is called directly so the approving-contact list is rebuilt for the
        ' client just derived.
        ClientID_TextChanged(sender, e)
      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub ApprovalMethodIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        ' Any edit marks the binder dirty, which Main_RefreshControlPermissions uses to decide
        ' whether Save is enabled and what caption Cancel shows.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub ApprovalNotesTextBox_TextChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Dropping files counts as an edit, the same as the text and combo changes.
  ''' </summary>
  Public Sub FileListBox_DragDrop(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields
        ' The previous selection is cleared first, because a contact chosen for the old client
        ' does not belong in the new client's list.
        .StatementApprovedByContactIDComboBox.SelectedValue = Nothing
        If .ClientID.HasValue Then
          ' With a client, the combo is editable and reloaded. Without one, it becomes view-only
          ' and keeps the cleared selection.
          .StatementApprovedByContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EDIT
          ' Fetches the contact list for this client and keeps it in SCREENDATA. The first
          ' argument is True only when no invoice ID is set. A failed fetch is raised as
          ' ScreenDataException so the catch below aborts the screen.
          SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(Not .ClientInvoiceID.HasValue, True, .ClientID)
          If Not SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM.Success Then
            Throw New Common.Structures.ScreenDataException(SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM, False, False)
          End If
          ' Event suppression is switched on around Initialize so that filling the combo is not
          ' handled as a user edit, and it is switched off again straight after.
          WFSV.IsSuppressEvents = True
          .StatementApprovedByContactIDComboBox.Initialize(
            SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM.Data,
            Contact_SimpleList.Fields.CONTACTID,
            Contact_SimpleList.Fields.CONTACTNAME)
          WFSV.IsSuppressEvents = False
        Else
          .StatementApprovedByContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VIEWABLE
        End If
      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  Public Sub StatementApprovedByContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  ''' <summary>
  ''' Recomputes the Save and Cancel state from the binder's dirty flag and Main_IsValid. Save is
  ''' EDIT only when the screen is both dirty and valid. For example, dirty with all three required
  ''' fields set gives EDIT, and dirty with no approval method gives Disabled. Cancel is always
  ''' EDIT. Its caption reads "&amp;Cancel" while changes are unsaved and returns to its default
  ''' once the screen is clean.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

    Static _dirty As Boolean

    With _cfg.Fields

      Dim dirty As Boolean = _cfg.DataBinder.IsDirty
      Dim _isValid As Boolean = True
      If Not Main_IsValid() Then _isValid = False

      If dirty <> _dirty Then
        _dirty = dirty
      End If

      If dirty AndAlso _isValid <> False Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.EDIT
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

      If Not dirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.EDIT

    End With

  End Sub

  ''' <summary>
  ''' Requires an approval method, notes and an approving contact, checked in that order and
  ''' stopping at the first missing one. Notes are tested only against Nothing.
  ''' </summary>
  Public Function Main_IsValid() As Boolean

    With _cfg.Fields
      If Not .ApprovalMethodIDComboBox.SelectedValue.HasValue Then
        Return False
      ElseIf .ApprovalNotesTextBox.Value Is Nothing Then
        Return False
      ElseIf Not .StatementApprovedByContactIDComboBox.SelectedValue.HasValue Then
        Return False
      Else
        Return True
      End If
    End With

  End Function

#End Region

#Region "State Machine"

  Private _currentState As State
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' Builds two flags: the first is set when there is no invoice ID and the second when there is
  ''' one, so exactly one of them is true.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(
        Not .ClientInvoiceID.HasValue,
        .ClientInvoiceID.HasValue
      )
    End With
  End Function

  ''' <summary>
  ''' Only the Save button's permissions are reset and reapplied here; other controls keep the
  ''' permissions they already have.
  ''' </summary>
  Public Sub RefreshState()

    Try

      With _cfg.Fields
        'Store computed state (there can be multiple concurrent states)
        _currentState = GetState()

        'Reset Permissions state to reapply accumulated permissions.
        .MainSaveButton.ControlPermissions.ResetState()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

#End Region

#Region "Presave, Postsave"

  ''' <summary>
  ''' Steps run in this order: permission check, binder pre-save, confirmation prompt, custom save.
  ''' A failing step exits without saving, and an exception in the custom save is logged before the
  ''' method leaves, without closing or refreshing. On success, close-on-save sets DialogResult OK.
  ''' Otherwise, unless reset-on-save is set, the screen reinitialises on the same invoice. PostSave
  ''' then recalculates totals, and with reset-on-save the screen reinitialises afresh.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

    Dim logic As Boolean = True
    Dim permission As Boolean = True
    Dim isSaved As Boolean = False

    With _cfg.Fields
      'Check that current user has edit permission for the dataaction
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.EDIT Then Exit Sub

      'BoilerPlate
      'Databinder
      If Not _cfg.DataBinder.Main_PreSave Then Exit Sub
      'Screen specific
      If Not _cfg.BusinessLogic.PreSave() Then Exit Sub

      Try
        'override to validate on save
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
        If _cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        End If
        logic = _cfg.CustomMethodResult.Success
        If logic Then isSaved = True
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try

      If logic And permission Then
        'handle closing the form. This is handled before the calls below to avoid 
        'the screen flashing when showing a new instance. Rather it just disappears.
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        Else
          If Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            ' Carrying the invoice ID in the spawn parameters makes the refreshed screen reload
            ' the record just saved.
            _cfg.SpawnParameters.ClientInvoiceID = .ClientInvoiceID
            _cfg.Refresh()
          End If
        End If
      End If

      If isSaved Then _cfg.BusinessLogic.PostSave()

      'if the screen is not closed then load the new item
      If logic And permission AndAlso _cfg.IsResetOnSave Then
        _cfg.IsInitialised = False
        _cfg.Refresh()
      End If

    End With
  End Sub

  ''' <summary>
  ''' Sets Cancel as the dialog result and closes the form; nothing is saved here.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      'BoilerPlate
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

  ''' <summary>
  ''' Recalculates the invoice totals after a successful save. On failure it returns False and shows
  ''' the error message, logging it only when the failure is not a validation error. The screen is
  ''' refreshed in either case.
  ''' </summary>
  Friend Function PostSave() As Boolean

    With _cfg.Fields
      PostSave = True

      Dim ps As ProcResult = APSV.DataLayer.ClientInvoice_CalcTotals.Execute(
      .ClientInvoiceID, False, False, Nothing, Nothing, Nothing)
      If Not ps.Success Then
        PostSave = False
        If ps.IsNotValidation Then MainForm.LogScreenProcResultError(ps)
        MessageBoxHelper.ShowOK(ps.UserErrorMessage(), False)
      End If

      _cfg.Refresh()

    End With
  End Function

  Friend Function PreSave() As Boolean
    'Alert User that a process they have initiated (by saving) will send an email

    With _cfg.Fields
      ' Answering No cancels the save before the custom save runs; any other answer lets it
      ' continue.
      Dim alertMessage As String = "Are you sure you want to approve this Statement? The Invoice will be sent to all Invoice Notification Contact(s)"
      If Not String.IsNullOrEmpty(alertMessage) AndAlso MessageBoxHelper.ShowYesNo(alertMessage, False) = DialogResult.No Then
        Return False
      End If
    End With

    Return True

  End Function

#End Region

End Class

End Namespace
