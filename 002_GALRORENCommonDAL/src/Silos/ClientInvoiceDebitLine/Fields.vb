' Column names for client invoice debit line records, held as public strings whose values match
' their own field names exactly.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceDebitLine
''' <summary>
''' Module members can be used unqualified anywhere in this namespace.
''' </summary>
Public Module Fields
	Public CLIENTINVOICEDEBITLINEID As String = "CLIENTINVOICEDEBITLINEID"
	Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
	Public DESCRIPTION As String = "DESCRIPTION"
	Public ITEMPRICE As String = "ITEMPRICE"
	Public ITEMQTY As String = "ITEMQTY"
	Public DEBITCREDITINVOICELINETYPEID As String = "DEBITCREDITINVOICELINETYPEID"
	Public ISFUTUREVERSION As String = "ISFUTUREVERSION"
	Public CLIENTID As String = "CLIENTID"
	Public ISMANUAL As String = "ISMANUAL"
End Module
End Namespace
