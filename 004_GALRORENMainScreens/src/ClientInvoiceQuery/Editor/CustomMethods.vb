' Holds the screen's custom pre-save hook. BusinessLogic calls it after the binder pre-save and
' before the save, and it can stop the save when the user declines to close a query.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace ClientInvoiceQuery.Editor

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend _isCalcTotalsReq As Boolean

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' Confirmation is asked only when all of these hold: the statement version is
                ' above zero, there is a debit or credit line, and a closed-by user is selected.
                If .StatementVersionNo.Value > 0 Then
                    If .HasDebitOrCreditLine.Value Then

                        If .QueryClosedByUIDComboBox.SelectedValue.HasValue Then

                            If MessageBoxHelper.ShowYesNo("Are you sure you want to close this Query? An updated version of the statement will be sent to all Statement Approval Notification Contact(s) if any changes have been made.", False) = DialogResult.No Then
                                Return New CustomMethodCancel()
                            End If
                        End If

                    End If
                End If
            End With

            ' Any path that does not return early reaches this success result, so the save goes
            ' ahead.
            Return New CustomMethodSuccess()
        End Function

    End Class
End Namespace
