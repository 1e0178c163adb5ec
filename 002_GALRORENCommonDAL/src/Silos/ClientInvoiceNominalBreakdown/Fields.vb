' Column names of the nominal breakdown result, each held as a string equal to its identifier.
Namespace Silos.ClientInvoiceNominalBreakdown
Public Module Fields
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public TOTALEXCVAT As String = "TOTALEXCVAT"
    Public CLIENTINVOICENOMINALBREAKDOWNID As String = "CLIENTINVOICENOMINALBREAKDOWNID"
    Public NOMINALFULLNAME As String = "NOMINALFULLNAME"
End Module
End Namespace
