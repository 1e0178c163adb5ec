' Column names of the grid list result set; ApplyLinq filters rows on ISSELECTED.
Namespace Silos.ClientInvoiceLineType_GridList
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ISSELECTED As String = "ISSELECTED"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module
End Namespace
