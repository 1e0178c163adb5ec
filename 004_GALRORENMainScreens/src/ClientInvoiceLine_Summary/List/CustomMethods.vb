' Asks the user to confirm, then queues two stored procedures that rebuild invoiceable client
' invoice line data, and refreshes the list. The procedures are queued in a fixed order, and the
' first failure stops the rest.
Option Explicit On
Option Strict On
Option Infer Off


Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms
Imports GALROREN.Common.Structures
Imports Newtonsoft.Json
Imports System.ComponentModel

Namespace ClientInvoiceLine_Summary.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function RefreshClientInvoiceLineButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields

                ' Answering No skips all work and still returns success.
                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to Refresh Invoiceable Activity Data?", False) = DialogResult.Yes Then

                    Dim result As DAL.Framework.ProcResult = DataLayer.DBSchedule_Immediate.Execute(DAL.SPROC.XPBririnex.PMV_CalcClientInvoiceLine, Nothing)
                    ' A failed first call returns an error, so the second procedure, the message
                    ' and the refresh are all skipped.
                    If Not result.Success Then Return New CustomMethodError(result, )

                    ' Parameters travel as JSON; this object serialises to {"isOvernight":true}.
                    result = DataLayer.DBSchedule_Immediate.Execute(DAL.SPROC.XPBririnex.PMV_UpdateVesConsumableAndClientInvoiceLine, JsonConvert.SerializeObject(New With {.isOvernight = True}))
                    If Not result.Success Then Return New CustomMethodError(result, )

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Invoiceable Activity Data Refresh has been scheduled", False)

                    _cfg.Refresh()

                End If

            End With

            Return New CustomMethodSuccess()

        End Function

    End Class

End Namespace
