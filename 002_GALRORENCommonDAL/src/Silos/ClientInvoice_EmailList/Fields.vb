' Lists this silo's field names as public module strings, each equal to its identifier; they are
' variables, not constants, so code can reassign them.
Namespace Silos.ClientInvoice_EmailList

Public Module Fields

  Public CLIENTID As String = "CLIENTID"

  Public CLIENTINVOICEID As String = "CLIENTINVOICEID"

  Public CLIENTNAME As String = "CLIENTNAME"

  Public INVOICEREF As String = "INVOICEREF"

  Public ISEMAILINVOICE As String = "ISEMAILINVOICE"

End Module

End Namespace
