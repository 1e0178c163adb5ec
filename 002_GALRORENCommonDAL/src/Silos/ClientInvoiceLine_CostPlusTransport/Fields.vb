' Column-name constants for cost-plus-transport invoice line data, each holding its own name as
' text, so callers can look up result columns without literal strings.
Namespace Silos.ClientInvoiceLine_CostPlusTransport

  Public Module Fields
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public DISPATCHLOADNO As String = "DISPATCHLOADNO"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ITEMCOST As String = "ITEMCOST"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
    Public PROCESSEDDATE As String = "PROCESSEDDATE"
    Public SALESORDERNO As String = "SALESORDERNO"
  End Module
End Namespace
