' Creates client invoices for a consignment sales order when the editor saves. Main_Save reads the
' order named by the SalesOrderID field and runs the separate-invoice creation procedure. It then
' recalculates invoice totals and refreshes invoice line client prices, and finally reports how
' many invoices were made. Any failed step returns an error result at once, so the later steps are
' skipped, and steps that already ran are not reversed by this method.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports System.Data

Namespace ClientInvoice_SalesOrder.Editor

Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration

  Friend Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region "Create Invoices For Consignment"

  Friend Function Main_Save() As Common.Structures.ICustomMethodResult

    With _cfg.Fields

      ' The order is read first to require exactly one matching row and to supply its number and
      ' consignment client name for the closing message.
      Dim salesOrder As Common.DAL.Framework.CacheItem = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)
      If Not salesOrder.Success Then Return New CustomMethodError(salesOrder)
      If Not salesOrder.IsSingleRow Then Return New CustomMethodSingleRowDataError(salesOrder)

      Dim result As Common.DAL.Framework.ProcResult

      ' Create Invoice

      result = APSV.DataLayer.ClientInvoice_AddSeparate.Execute(.SalesOrderID, Nothing)
      If Not result.Success Then Return New CustomMethodError(result)

      ' The creation procedure's ReturnValue is taken as the number of invoices created and is
      ' shown in the message.
      Dim clientInvoiceCount As Integer = result.ReturnValue

      ' Refresh Invoice Totals

      result = APSV.DataLayer.ClientInvoice_CalcTotals.Execute(
                            Nothing, True, False,
                            Nothing, Nothing, Nothing
                          )
      If Not result.Success Then Return New CustomMethodError(result)

      ' Refresh Invoice Line Client Prices

      result = APSV.DataLayer.ClientInvoiceLine_ClientPriceRefresh.Execute(Nothing, True, False, Nothing)
      If Not result.Success Then Return New CustomMethodError(result)

      ' Show Success Message
      MessageBoxHelper.ShowOK($"{clientInvoiceCount} Invoice(s) successfully created for Consignment Order {salesOrder.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.SALESORDERNO)} - {salesOrder.Data.Rows(0).Field(Of String)(Common.DAL.Silos.SalesOrder.Fields.CONSIGNMENTCLIENTNAME)}", False)

      Return New CustomMethodSuccess

    End With

  End Function

#End Region

End Class

End Namespace
