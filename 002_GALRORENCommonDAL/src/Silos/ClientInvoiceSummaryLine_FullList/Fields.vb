' Holds public string fields, each set to its own upper-case name, usable as column names for the
' full-list rows.
Namespace Silos.ClientInvoiceSummaryLine_FullList
Public Module Fields
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public DESCRIPTION As String = "DESCRIPTION"
    Public INVOICELINENO As String = "INVOICELINENO"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public ITEMQTY As String = "ITEMQTY"
    Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
End Module
End Namespace
