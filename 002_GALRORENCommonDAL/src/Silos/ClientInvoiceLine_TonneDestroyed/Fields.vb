' Result column names written as upper-case strings that equal their own identifiers, used to look
' up columns in the returned rows by name.
Namespace Silos.ClientInvoiceLine_TonneDestroyed
Public Module Fields
    Public CERTIFICATENOTEXT As String = "CERTIFICATENOTEXT"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTPRICE As String = "CLIENTPRICE"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ITEMQTY As String = "ITEMQTY"
    Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
    Public PROCESSEDDATE As String = "PROCESSEDDATE"
End Module
End Namespace
