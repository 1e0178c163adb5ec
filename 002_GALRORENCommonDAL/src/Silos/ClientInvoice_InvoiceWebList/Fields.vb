' Column names of the rows in MasterData; ApplyLinq reads CLIENTID and INVOICETYPEID through these
' names when filtering.
Namespace Silos.ClientInvoice_InvoiceWebList
Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
  Public CLIENTNAME As String = "CLIENTNAME"
  Public INVOICEDATE As String = "INVOICEDATE"
  Public INVOICEFREQUENCYNAME As String = "INVOICEFREQUENCYNAME"
  Public INVOICEREF As String = "INVOICEREF"
  Public INVOICETYPEID As String = "INVOICETYPEID"
  Public INVOICETYPENAME As String = "INVOICETYPENAME"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
