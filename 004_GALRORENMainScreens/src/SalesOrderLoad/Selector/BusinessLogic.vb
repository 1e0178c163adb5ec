' Handles the user events of the sales order load selector dialog. When the search text or filters
' change, the chosen load ID is cleared and DataBinder re-queries the grid. Choosing a row copies
' its load ID and number into Fields and closes the dialog with OK, and the caller reads the
' result there. The search and grid handlers catch any exception, flag the configuration to abort,
' and report a critical screen error in Finally.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.APSV

Namespace SalesOrderLoad.Selector

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    ' The ID is cleared before the refresh so that Refresh_Grid searches by the
                    ' typed text and filters, not by an earlier chosen load. Resetting the
                    ' previous text afterwards stops the same text from starting another search on
                    ' the next Validated or Enter event.
                    If .SearchTextBox.HasTextChanged OrElse .HasFiltersChanged Then ' BL21
                        .SalesOrderLoadID = Nothing
                        _cfg.DataBinder.Refresh_Grid()
                        .SearchTextBox.ResetPrevText()
                    End If

                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        Public Sub Grid_ButtonClick(sender As System.Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Try

                With _cfg.Fields
                    ' Only the select button column gives a result; clicks on other grid buttons
                    ' leave the dialog open.
                    If buttonName = "GRID_SELECTBUTTON" Then
                        .SalesOrderLoadID = row.Value(Fields.Grid_Columns.SalesOrderLoadID)
                        .LoadNo = row.Value(Fields.Grid_Columns.LoadNo)
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Returns OK with both values emptied, so a caller reading Fields after OK gets no load.
        ''' Cancel closes without touching them.
        ''' </summary>
        Public Sub ClearButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                .SalesOrderLoadID = Nothing
                .LoadNo = Nothing
            End With

            _cfg.DialogForm.DialogResult = DialogResult.OK

        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            ' Constitutes a successful result from the screen
            _cfg.DialogForm.DialogResult = DialogResult.OK
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' Constitutes a unsuccessful result from the screen
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub

        ' We need to handle the Grid.RowDoubleClick here because we want its functionality to be the same as the select button.
        Friend Sub Grid_RowDoubleClick(sender As System.Object, row As GridRow)

            With _cfg.Fields
                ' A double-click counts as a select only when the select button's permission is
                ' Not_Applicable, or Read_Only on a button that is neither a data action nor
                ' modal. Otherwise the double-click is ignored.
                If (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Not_Applicable OrElse
                        (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read_Only AndAlso
                        Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
                        Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal)) Then
                    Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
                End If
            End With

        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            With _cfg
                ' F4 and F11 only highlight the Clear and Cancel buttons; the clear or cancel
                ' itself still comes from their Click handlers.
                If e.KeyCode = Keys.F4 Then
                    .Fields.MainClearButton.Highlight()
                ElseIf e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()
                End If
            End With
        End Sub


    End Class

End Namespace
