' Handles the selector dialog's user events: a changed search text clears the chosen sales order
' line and reloads the grid, while the grid's select button, an allowed row double-click, Clear
' and Cancel set the result fields and close the dialog through DialogResult. Every handler
' reaches the fields, data binder and dialog through the shared Configuration. The two guarded
' handlers pass any exception to SetAbortAndClose, then report a critical screen error once the
' abort flag is set.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls

Namespace SalesOrderLine_Processing.Selector

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)

            _cfg = config

        End Sub

        Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' ResetPrevText runs after the refresh so the current text becomes the
                    ' baseline for the next HasTextChanged check.
                    If .SearchTextBox.HasTextChanged Then

                        ' Clearing the ID first makes Refresh_Grid search by text alone instead of
                        ' fetching the previously chosen line.
                        .SalesOrderLineID = Nothing

                        _cfg.DataBinder.Refresh_Grid()

                        .SearchTextBox.ResetPrevText()

                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Grids.GridRow)

            Try

                With _cfg.Fields

                    If buttonName = "GRID_SELECTBUTTON" Then

                        ' DirectCast needs the cell to hold a boxed Integer or Nothing; any other
                        ' type throws, and the generic catch turns that into an abort.
                        .SalesOrderLineID = DirectCast(row(Fields.Grid_Columns.SalesOrderLineID), Integer?)
                        .AssetSerialNo = CType(row(Fields.Grid_Columns.AssetSerialNo), String)

                        ' Setting DialogResult closes the modal form, leaving the two fields for
                        ' the caller to read.
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                    End If

                End With

            Catch ex As GALROREN.Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        Public Sub ClearButton_Click(sender As Object, e As EventArgs)

            ' Clear still closes with OK, so the caller gets a successful result with both
            ' selection fields empty, unlike Cancel.
            With _cfg.Fields

                .SalesOrderLineID = Nothing
                .AssetSerialNo = Nothing

            End With

            With _cfg.DialogForm

                .DialogResult = Windows.Forms.DialogResult.OK

            End With

        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

        End Sub


        Friend Sub Grid_RowDoubleClick(sender As Object, ByVal row As Grids.GridRow)

            With _cfg.Fields

                ' A double-click selects only when the select button is read-write, or is
                ' read-only and is neither a data action nor modal.
                If (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READWRITE) OrElse
                    (Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY AndAlso
                     Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
                     Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal) Then

                    Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)

                End If

            End With

        End Sub

        Public Sub KeyDown(e As KeyEventArgs)

            With _cfg

                ' F4 and F11 only highlight their buttons; other keys are ignored.
                If (e.KeyCode = Keys.F4) Then

                    .Fields.MainClearButton.Highlight()

                ElseIf (e.KeyCode = Keys.F11) Then

                    .Fields.MainCancelButton.Highlight()

                End If

            End With

        End Sub

    End Class

End Namespace
