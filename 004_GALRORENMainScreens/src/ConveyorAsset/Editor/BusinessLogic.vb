' Handles keyboard shortcuts and the cancel action for the conveyor asset editor dialog. KeyDown
' maps F11 to highlighting the cancel button and Alt+C to CancelButton_Click, which closes the
' dialog with a Cancel result. Exceptions are recorded on the shared Configuration and reported
' through MainForm when it is marked to abort.
Option Explicit On
Option Strict On
Option Infer On

Namespace ConveyorAsset.Editor

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try
                With _cfg

                    Select Case True
                        Case e.KeyCode = Keys.F11
                            _cfg.Fields.MainCancelButton.Highlight()
                        ' Alt+C acts only when the button's current permission is Enabled. The
                        ' handler is called directly with Nothing arguments, which it does not
                        ' read.
                        Case e.Alt And e.KeyCode = Keys.C
                            If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) Then
                                .Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                    End Select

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
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            Dim fld = _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()

        End Sub

    End Class
End Namespace
