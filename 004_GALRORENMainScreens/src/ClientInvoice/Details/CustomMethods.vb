' After a client invoice saves, reruns its nominal breakdown refresh when the
' accrue-to-activity-dates checkbox changed and the invoice is complete, and passes the outcome to
' the framework.
Namespace ClientInvoice.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Framework Method Overrides"

#Region "Main Screen Code"

        Friend Overloads Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As GALROREN.Common.Structures.ICustomMethodResult
            'DESCRIPTION: Refresh client invoice nominal breakdown if required

            With _cfg.Fields
                ' An unchanged flag skips the refresh and falls through to success.
                If .PrevIsAccrueToActivityDates <> .IsAccrueToActivityDatesCheckBox.IsChecked Then
                    If .IsComplete = True Then
                        Dim result As GALROREN.Common.DAL.Framework.ProcResult = Common.Helpers.APSV.DataLayer.ClientInvoiceNominalBreakdown_Refresh.Execute(.ClientInvoiceID)
                        ' A failed procedure result is wrapped and returned instead of success.
                        If Not result.Success Then Return New Common.Structures.CustomMethodError(result)
                    End If
                End If
            End With

            Return New Common.Structures.CustomMethodSuccess()
        End Function

#End Region

#End Region

    End Class
End Namespace
