' Maps keys on the import editor to focus moves and to the save and cancel buttons. F7 and F8 call
' SelectNextControl from the active control, passing False and True respectively. F12 and F11 only
' highlight a button. Alt+S and Alt+C select the button and call its click handler, but only when
' that button is ReadWrite. Each branch exits once it is handled, so at most one action runs per
' key event. Errors take the same abort-and-close path as RefreshState.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports GALROREN.Common.Structures
Imports Fields = GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Fields
Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Partial Public Class BusinessLogic

#Region "Code inserted by the Developer in this section gets to the database first."

#End Region

#Region "Code inserted by the Developer in this section gets to the database last."

    Public Sub KeyDown(e As KeyEventArgs)
        Try
            ' Despite its name, this local holds the configuration itself, which is why the code
            ' below reads fields.Fields and fields.BusinessLogic.
            Dim fields = _cfg 'for more readable code

            If e.KeyCode = Keys.F7 Then 'Next Tab
                _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)
                Exit Sub
            End If

            If e.KeyCode = Keys.F8 Then 'Previous Tab
                _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)
                Exit Sub
            End If

            If e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
                Exit Sub
            End If

            ' Both operands are Booleans, so And here is a logical test that evaluates both sides.
            ' While Main_PreSave_Action has the button set to ReadOnly during an import, this
            ' shortcut does nothing.
            If e.Alt And e.KeyCode = Keys.S Then
                If fields.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
                    fields.Fields.MainSaveButton.Select()
                    fields.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
                Exit Sub
            End If

            If e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
                Exit Sub
            End If

            ' CancelButton_Click has no permission check of its own, so this test is the only
            ' thing that guards the shortcut.
            If e.Alt And e.KeyCode = Keys.C Then
                If fields.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
                    fields.Fields.MainCancelButton.Select()
                    fields.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
                Exit Sub
            End If

        Catch ex As GALROREN.Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "Initialisation Methods"

#End Region

End Class
End Namespace
