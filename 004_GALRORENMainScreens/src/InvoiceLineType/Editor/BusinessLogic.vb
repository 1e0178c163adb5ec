' Handles keyboard shortcuts and closing for the invoice line type editor dialog, and reports any
' failure through the shared configuration. KeyDown arrives from Configuration.KeyDown, while
' CancelButton_Click serves both the cancel button's Click event and the Alt+C shortcut.
Option Explicit On
Option Infer Off
Imports UsrConfig = GALROREN.Main.Screens.InvoiceLineType.Editor.Configuration

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common


Namespace InvoiceLineType.Editor


#Region "BusinessLogic"

Public Class BusinessLogic
    Private ReadOnly _cfg As UsrConfig

    Public Sub New(config As UsrConfig)
        _cfg = config
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
        Dim cfg As UsrConfig = _cfg

        Try

            With cfg

                ' F11 only highlights the cancel button, whereas Alt+C acts on it, and only when
                ' the user has full control of that button.
                If e.KeyCode = Keys.F11 Then
                    .Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.C Then

                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.FullControl Then
                        .Fields.MainCancelButton.Select()
                        ' Called with Nothing for sender and e, which the handler never reads.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With


        Catch screenDataException As Structures.ScreenDataException

            _cfg.SetAbortAndClose(screenDataException)

        Catch exception As Exception

            _cfg.SetAbortAndClose(exception)

        Finally

            ' Both catch blocks set the abort flag, so any exception here ends in
            ' ScreenCriticalError.
            If _cfg.IsAbortAndClose Then
                ' Clean up the Controllers, Fields etc.
                MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub


    Public Function Main_IsValid() As Boolean

        ' Valid once InvoiceLineTypeID has a value; nothing else is checked.
        If Not _cfg.Fields.InvoiceLineTypeID.HasValue Then Return False

        ' All items are valid
        Return True

    End Function

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' DialogResult is set before Close so the caller sees Cancel.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With

    End Sub


End Class

#End Region

End Namespace
