' Handles the user actions of a small dialog that picks a consignment client and one of its sales
' orders to invoice. Controller wires control events to these handlers, and each handler reaches
' the fields, data binder and dialog form through the shared Configuration. Any change marks the
' data binder dirty and calls Main_RefreshControlPermissions, which shows Save only when the data
' is dirty and Main_IsValid passes. Saving runs the data binder's pre-save check, then the custom
' save method, and then closes or reloads the dialog depending on the configuration's save flags.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Namespace ClientInvoice_SalesOrder.Editor
Public Class BusinessLogic
  Private ReadOnly _cfg As Configuration
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Maps keys to navigation and the two main buttons: F7 moves focus backward, F8 moves it
  ''' forward, F12 and F11 only highlight Save and Cancel, while Alt+S and Alt+C actually run them.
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
        ElseIf (e.Alt And e.KeyCode = Keys.S) Then
          ' Alt+S acts only when Save currently has Edit permission, which
          ' Main_RefreshControlPermissions grants only for dirty, valid data; focus moves to the
          ' button before its click handler is called directly with no sender or arguments.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          .Fields.MainCancelButton.Highlight()
        ElseIf (e.Alt And e.KeyCode = Keys.C) Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If

      End With

    Catch abortEx As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(abortEx, abortEx.Message, abortEx.ParameterText, abortEx.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      ' The abort flag may have been set before this call, so the critical error screen is shown
      ' whenever the flag is raised, not only after a catch.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

    End Try
  End Sub

  Public Sub SalesOrderIDSelectorButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

        ' The selector dialog is limited to the chosen consignment client and to orders flagged as
        ' not fully invoiced and separate; the current SalesOrderID is not passed in.
        Dim screenResult = MainForm.OpenDialog(GetType(SalesOrder.Selector.Configuration), New SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue, .SalesOrderID = Nothing, .Main_IsNotFullyInvoiced = True, .Main_IsSeparate = True})

        If screenResult.Result <> DialogResult.Cancel Then
          ' The previous ID is kept so that the change handler below runs only when the pick
          ' actually changed the order.
          Dim salesOrderIDTemp As Int32? = .SalesOrderID
          ' Events are suppressed while the ID and display text are written, and the text-changed
          ' handler is then called once by hand.
          WFSV.IsSuppressEvents = True
          .SalesOrderID = CType(screenResult.Fields, SalesOrder.Selector.Fields).SalesOrderID
          .SalesOrderIDSelector.Value = CType(screenResult.Fields, SalesOrder.Selector.Fields).SalesOrderFullName
          WFSV.IsSuppressEvents = False
          ' The extra null clauses are needed because <> on two nullable integers yields Nothing
          ' when either side is Nothing; for example, 5 to Nothing gives Nothing Or False Or True,
          ' which is True, while Nothing to Nothing stays Nothing and the handler is skipped.
          If salesOrderIDTemp <> .SalesOrderID Or (salesOrderIDTemp Is Nothing And .SalesOrderID IsNot Nothing) Or (salesOrderIDTemp IsNot Nothing And .SalesOrderID Is Nothing) Then _cfg.BusinessLogic.SalesOrderIDSelector_TextChanged(sender, e)
        End If
    End With

   End Sub

  Public Sub ConsignmentClientIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        ' The sales order is cleared only after ShowScreen has set IsInitialised, so the first
        ' value load keeps any order already bound, while later client changes drop it.
        If _cfg.IsInitialised Then
            .SalesOrderID = Nothing
            .SalesOrderIDSelector.Value = Nothing
        End If

        ' The selector button becomes editable only once a client is selected, and its dialog
        ' filters by that client.
        If .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
          .SalesOrderIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
        Else
          .SalesOrderIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
        End If

      End With
      _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
     Catch abortEx As GALROREN.Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(abortEx, abortEx.Message, abortEx.ParameterText, abortEx.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub SalesOrderIDSelector_TextChanged(sender As System.Object, e As System.EventArgs)

    Try
      With _cfg.Fields

      End With

     _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
    Catch abortEx As ScreenDataException
      _cfg.SetAbortAndClose(abortEx, abortEx.Message, abortEx.ParameterText, abortEx.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

    With _cfg.Fields

      Dim _IsDirty = _cfg.DataBinder.IsDirty
      Dim _IsValid = True

      If Not Main_IsValid() Then _IsValid = False

      If _IsDirty <> _IsDirtyPrior Then _IsDirtyPrior = _IsDirty

      ' Save is shown only when something changed and both required values are present; a clean
      ' screen, or a missing client or order, hides it, which also blocks the Alt+S path and the
      ' check in MainSaveButton_Click.
      If _IsDirty AndAlso _IsValid <> False Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
      End If

      ' A clean screen restores the button's default caption; once the data is dirty, the caption
      ' reads Cancel with C as the access key.
      If Not _IsDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If

      .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Edit 'NOTE: The Cancel button is ALWAYS visible and can be disabled (if required)

    End With

   End Sub

  Private _IsDirtyPrior As Boolean
  ''' <summary>
  ''' This function assesses whether or not the user can save the screen
  ''' depending on if enough data has been entered, right now it will check for:
  ''' - Required fields
  ''' </summary>
  Public Function Main_IsValid() As Boolean

    With _cfg.Fields
      ' Both the client and the sales order are required; if either is missing the method returns
      ' False, which keeps Save hidden.
      If Not .ConsignmentClientIDComboBox.SelectedValue.HasValue Then Return False
        If Not .SalesOrderID.HasValue Then Return False
    End With

    Return True

   End Function

  Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

    Dim Success As Boolean = True
    Dim ShowSuccessMessage As Boolean = True
    ' Nothing happens unless Save has Edit permission and the data binder's pre-save step returns
    ' True.
    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
      If _cfg.DataBinder.Main_PreSave() Then

        Try
          ' The custom save result supplies an optional user message and the success flag; an
          ' exception is logged and the method returns, leaving the dialog open without closing or
          ' reloading.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_Save()
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          Success = _cfg.CustomMethodResult.Success
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try

        ' With the constructor defaults (close on save True, reset on save False), a successful
        ' save sets DialogResult to OK and closes the dialog; with both flags off, the screen
        ' reloads here instead.
        If Success And ShowSuccessMessage Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              ' Clearing IsInitialised makes Refresh reload the controls from the data binder even
              ' when nothing is dirty.
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If

        ' Reset on save reloads the screen after a successful save, even when close on save has
        ' already set the dialog result.
        If Success And ShowSuccessMessage Then
          If _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

      End If

    End If
  End Sub

  Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

    With _cfg.Fields
      ' The dialog is closed with Cancel whatever the unsaved changes, and no prompt is shown.
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With

  End Sub

End Class
End Namespace
