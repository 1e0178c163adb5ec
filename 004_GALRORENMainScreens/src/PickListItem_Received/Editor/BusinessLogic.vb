' Handles the editor's keyboard shortcuts and control events, reaching the fields, data binder and
' dialog through the shared Configuration. F7 and F8 move focus, and F12 and F11 highlight Save
' and Cancel. Alt+S and Alt+C call the same click handlers, but only while that button currently
' has full permission. Text edits mark the binder dirty and recompute button permissions. Saving
' runs the pre-save check and persists through the data binder, then either closes the dialog or
' reinitialises and refreshes it.
#Region " PickListItemsEditor_BusinessLogic "

Namespace PickListItem_Received.Editor

  Partial Public Class BusinessLogic

#Region " Declarations "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region " State "

    ''' <summary>
    ''' Backed by the implicit _currentState field, which RefreshState assigns, so reads return the
    ''' state from the last refresh.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#End Region

#Region " Listener Methods "

    Public Sub KeyDown(e As KeyEventArgs)

      Try

        With _cfg

          If e.KeyCode = Keys.F7 Then

            ' Focus 'Previous' Control
            .SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then

            ' Focus 'Next' Control
            .SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then

            ' Focus Save Button
            _cfg.Fields.MainSaveButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.S Then

            ' Execute Save
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
              .Fields.MainSaveButton.Select()
              ' Called directly with Nothing arguments; neither click handler reads its sender or
              ' event args.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = Keys.F11 Then

            ' Focus Cancel Button
            _cfg.Fields.MainCancelButton.Highlight()

          ElseIf e.Alt And e.KeyCode = Keys.C Then

            ' Launch Cancel
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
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
        ' Runs even after a caught exception, so a failure recorded by SetAbortAndClose is
        ' reported here as a critical screen error.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub ItemStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          ' Mark data as dirty.
          _cfg.DataBinder.IsDirty = True

          ' Dirty is set before this refresh, so the save button can become enabled on the same
          ' edit.
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Modal)

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      Dim isValid As Boolean = True

      ' Permission is checked again here because both Alt+S and the real button click arrive in
      ' this method.
      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full AndAlso _cfg.DataBinder.Main_PreSave() Then

        Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

        If isSaved And isValid Then
          ' With IsCloseOnSave the dialog ends with OK. Otherwise, clearing IsInitialised makes
          ' Refresh rebind the controls and rerun PostInitialise.
          If _cfg.IsCloseOnSave Then
            DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
          ElseIf Not _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If
        End If

        ' With Configuration's defaults (close False, reset True), the first block does nothing
        ' and the reset happens here.
        If isSaved And isValid AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If

      End If

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        ' DialogResult is set before Close so the caller receives Cancel.
        DirectCast(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
        DirectCast(_cfg.DialogForm, Form).Close()

      End With

    End Sub

#End Region

  End Class

End Namespace

#End Region
