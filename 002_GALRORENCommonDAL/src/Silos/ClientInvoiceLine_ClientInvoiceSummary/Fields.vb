' Column names used to read fields of the invoice-line summary rows by name. Each value is
' identical to its member name, and they cover asset type, client, line type, quantity, traffic
' light, invoice, price totals and hazardous-battery client.
Namespace Silos.ClientInvoiceLine_ClientInvoiceSummary
Public Module Fields

    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CLIENTID As String = "CLIENTID"
    Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ITEMQTY As String = "ITEMQTY"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
    Public TOTALPRICEINCVAT As String = "TOTALPRICEINCVAT"
    Public TOTALPRICEVAT As String = "TOTALPRICEVAT"
    Public HAZARDOUSBATTERYCONSIGNMENTCLIENTID As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTID"
    Public HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME"

End Module
End Namespace
