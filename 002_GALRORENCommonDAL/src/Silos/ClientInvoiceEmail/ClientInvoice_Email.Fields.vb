' Provides upper-case client invoice email field name strings as public, assignable module-level
' variables.
Namespace Silos.ClientInvoiceEmail
  Public Module Fields
    Public CLIENTINVOICEEMAILID As String = "CLIENTINVOICEEMAILID"
    Public CLIENTINVOICEEMAILTYPENAME As String = "CLIENTINVOICEEMAILTYPENAME"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public SENTTEXT As String = "SENTTEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module
End Namespace
