' Handles the selector dialog's user actions: search-box validation, selection from the grid by
' button or double-click, the Clear and Cancel buttons, and F-key shortcuts. The chosen invoice is
' written into the shared Fields object (ClientInvoiceID, InvoiceRef). The dialog closes when
' DialogForm.DialogResult is set, and the caller reads that result. Handlers that can fail pass
' exceptions to SetAbortAndClose and then report through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Masked
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures

Namespace ClientInvoice.Selector
  Public Class BusinessLogic

#Region " Initialisation Code "

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region 'Initialisation Code


#Region " Validation Methods "

    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The grid reloads only when the search text or a filter differs from the last run.
          ' Clearing ClientInvoiceID first stops a previously chosen invoice from restricting the
          ' new search. ResetPrevText afterwards makes an unchanged re-validation, such as
          ' pressing Enter twice, do nothing.
          If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged() Then
            .ClientInvoiceID = Nothing
            _cfg.DataBinder.Refresh_Grid()
            .SearchTextBox.ResetPrevText()
          End If
        End With
      Catch exData As ScreenDataException
        _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' This covers failures raised here and the ScreenDataException that Refresh_Grid throws
        ' for an unsuccessful search.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region 'Validation Methods


#Region " Start Button Send to Grid "

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      Try
        With _cfg.Fields
          ' Only the select button copies the row's values out and closes the dialog. Any other
          ' button name does nothing here.
          If buttonName = "GRID_SELECTBUTTON" Then
            .ClientInvoiceID = row.Value(Fields.Grid_Columns.ClientInvoiceID)
            .InvoiceRef = row.Value(Fields.Grid_Columns.InvoiceRef)
            _cfg.DialogForm.DialogResult = DialogResult.OK
          End If
        End With
      Catch exData As ScreenDataException
        _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

#End Region 'Start Button Send to Grid


#Region " Main Screen Clear/Close Buttons "

    ''' <summary>
    ''' Clear still closes with OK, but both outputs are Nothing, so the caller receives "no
    ''' invoice" rather than a cancellation.
    ''' </summary>
    Public Sub ClearButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        .ClientInvoiceID = Nothing
        .InvoiceRef = Nothing
        _cfg.DialogForm.DialogResult = DialogResult.OK
      End With
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      _cfg.DialogForm.DialogResult = DialogResult.OK
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End Sub

#End Region 'Main Screen Clear/Close Buttons

#Region " Grid Double Click "

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        ' A double-click counts as pressing Select only if that button may execute, or if it has
        ' Select permission and is neither a data action nor modal. Otherwise the double-click is
        ' ignored.
        If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Execute OrElse
            (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Select AndAlso
              Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
              Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
        End If
      End With
    End Sub

#End Region 'Grid Double Click


#Region " Screen Key Handling "

    Public Sub KeyDown(e As KeyEventArgs)
      With _cfg
        If e.KeyCode = Keys.F4 Then
          .Fields.MainClearButton.Highlight()
        ElseIf e.KeyCode = Keys.F11 Then
          .Fields.MainCancelButton.Highlight()
        End If
      End With
    End Sub

#End Region 'Screen Key Handling


  End Class
End Namespace
