' Performs the save for the editor: it adds invoices for the selected invoice group, then
' recalculates invoice totals and refreshes client prices on invoice lines. The steps run in a
' fixed order, and the first failure returns an error result built from that step's ProcResult.
' Success ends with a message to the user, and BusinessLogic then decides whether to close or
' refresh.
Namespace ClientInvoice_ClientInvoiceGroup.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region "Main"

    Friend Function Main_Save() As GALROREN.Common.Structures.ICustomMethodResult

        With _cfg.Fields

            Dim result As GALROREN.Common.DAL.Framework.ProcResult

            ' Only the group is passed; the client selection is not read here, since the group
            ' list was already loaded for that client.
            result = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_AddInvoiceGroup.Execute(Nothing,
                                                                                     .ClientInvoiceGroupIDComboBox.SelectedValue)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If
            ' The procedure's return value is treated as the number of invoices created and is
            ' shown in the success message.
            Dim invoicesAdded As Integer = result.ReturnValue

            ' These two steps run only after the invoices are added, and no step here reverses an
            ' earlier one when a later one fails.
            result = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_CalcTotals.Execute(Nothing, True, False, Nothing, Nothing, Nothing)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If

            result = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceLine_ClientPriceRefresh.Execute(Nothing, True, False, Nothing)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If

            ' The group and client names come from the group combo's selected row, which holds
            ' both name columns.
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("{0} Invoice(s) successfully created for Invoice Group {1} - {2}",
                                                                       invoicesAdded,
                                                                       .ClientInvoiceGroupIDComboBox.SelectedDataRow.Field(Of String)(Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME),
                                                                       .ClientInvoiceGroupIDComboBox.SelectedDataRow.Field(Of String)(Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTNAME)))
            Return New Common.Structures.CustomMethodSuccess

        End With

    End Function

#End Region 'Main


End Class
End Namespace
