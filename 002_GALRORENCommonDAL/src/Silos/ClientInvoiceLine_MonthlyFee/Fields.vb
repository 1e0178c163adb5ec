' Column-name strings for reading rows of the monthly-fee result; each value equals its own name.
Namespace Silos.ClientInvoiceLine_MonthlyFee
Public Module Fields

#Region "Member Variables"

	Public CLIENTINVOICEID As String ="CLIENTINVOICEID"
	Public INVOICELINETYPENAME As String ="INVOICELINETYPENAME"
	Public ITEMQTY As String ="ITEMQTY"
	Public LINEPRICEEXCVAT As String ="LINEPRICEEXCVAT"
	Public PROCESSEDDATE As String ="PROCESSEDDATE"
	Public CLIENTPRICE As String ="CLIENTPRICE"

#End Region

End Module
End Namespace
