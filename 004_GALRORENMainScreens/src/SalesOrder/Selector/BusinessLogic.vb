' Serves as the event handler layer of the sales order selector dialog: it turns search input,
' grid clicks and toolbar buttons into changes to the shared Fields and into a DialogResult on the
' dialog form. Handlers that refresh or read grid data trap errors through the shared
' Configuration's SetAbortAndClose and then report a critical screen error via the main form.
' Selection and clearing both end with OK, Cancel with Cancel, so the caller tells them apart by
' whether SalesOrderID is set.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace SalesOrder.Selector
Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "EVENTS"

    ''' <summary>
    ''' Re-queries only when the search text or the filters have changed since the last search.
    ''' SalesOrderID is cleared first so that Refresh_Grid searches by the new text instead of
    ''' reselecting an earlier order. ResetPrevText comes after the refresh, so a repeat validation
    ''' with the same text, such as Enter followed by losing focus, skips the query.
    ''' </summary>
    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then
                    .SalesOrderID = Nothing
                    _cfg.DataBinder.Refresh_Grid()
                    .SearchTextBox.ResetPrevText()
                End If
            End With

        Catch ex As ScreenDataException
            ' ScreenDataException carries its own parameter text and user message, which are
            ' passed on for display; any other exception aborts with the exception alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Only the GRID_SELECTBUTTON name is acted on; any other button name falls through without
    ''' changes. Setting DialogResult on the dialog form closes it.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        Try
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_SELECTBUTTON"
                        .SalesOrderID = row.Value(.Grid_Columns.SalesOrderID)
                        .SalesOrderFullName = row.Value(.Grid_Columns.SalesOrderFullName)
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                End Select
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Returns OK with both values set to Nothing, so OK with no SalesOrderID means the user
    ''' cleared the selection rather than cancelled.
    ''' </summary>
    Public Sub ClearButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            .SalesOrderID = Nothing
            .SalesOrderFullName = Nothing
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End With
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.OK
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' A double click acts as the select button when that button has Normal permission, or View
    ''' permission while it is neither a data action nor modal; otherwise the double click does
    ''' nothing.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If .Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal _
                OrElse _
                (.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.View _
                 AndAlso Not .Grid_Columns.SelectButton.IsDataAction AndAlso
                 Not .Grid_Columns.SelectButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
            End If
        End With
    End Sub

#End Region '#Region "EVENTS"

#Region "KEY DOWN EVENTS"

    ''' <summary>
    ''' F4 highlights the clear button and F11 the cancel button; other keys are ignored.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        With _cfg
            If e.KeyCode = Keys.F4 Then
                .Fields.MainClearButton.Highlight()
            ElseIf e.KeyCode = Keys.F11 Then
                .Fields.MainCancelButton.Highlight()
            End If
        End With
    End Sub

#End Region '#Region "KEY DOWN EVENTS"

End Class
End Namespace
