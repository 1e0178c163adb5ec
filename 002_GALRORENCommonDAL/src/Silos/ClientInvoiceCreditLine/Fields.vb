' Names the credit line columns as upper-case strings equal to their own names; they are public
' module variables, not constants, so any code can reassign them.
Namespace Silos.ClientInvoiceCreditLine
Public Module Fields
	Public CLIENTINVOICECREDITLINEID As String = "CLIENTINVOICECREDITLINEID"
	Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
	Public DESCRIPTION As String = "DESCRIPTION"
	Public ITEMPRICE As String = "ITEMPRICE"
	Public ITEMQTY As String = "ITEMQTY"
	Public NCRREF As String = "NCRREF"
	Public DEBITCREDITINVOICELINETYPEID As String = "DEBITCREDITINVOICELINETYPEID"
	''' <summary>
	''' API.Save passes no parameter for this column, nor for ISFUTUREVERSION or ISMANUAL.
	''' </summary>
	Public ISNCRREFREQ As String = "ISNCRREFREQ"
	Public RELATEDCLIENTINVOICESUMMARYLINEID As String = "RELATEDCLIENTINVOICESUMMARYLINEID"
	Public ISFUTUREVERSION As String = "ISFUTUREVERSION"
	Public ISMANUAL As String = "ISMANUAL"
	Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
