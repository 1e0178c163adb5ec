' Adds one screen-specific shortcut on top of the base customisation class: F1 highlights the add
' work requirement button. BusinessLogic.KeyDown calls it after its own key handling.
Imports RalnoRo.WinForms.Constants

Namespace Movement_CheckedIn.Details

    Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Overloads Sub KeyDown(e As KeyEventArgs)

            With _cfg.Fields
                Select Case e.KeyCode
                    Case Windows.Forms.Keys.F1
                        .AddSalesOrderLine_WorkReqButton.Highlight()

                End Select
            End With
        End Sub

    End Class

End Namespace
