' Column-name strings for pallet-storage result rows, each equal to its own name, with date and
' stock-location columns beyond the monthly-fee list.
Namespace Silos.ClientInvoiceLine_PalletStorage
Public Module Fields

#Region "Member Variables"

	Public CLIENTINVOICEID As String ="CLIENTINVOICEID"
	Public COMPOSITESTARTDATE As String ="COMPOSITESTARTDATE"
	Public FROMDATE As String ="FROMDATE"
	Public INVOICELINETYPENAME As String ="INVOICELINETYPENAME"
	Public ITEMQTY As String ="ITEMQTY"
	Public LASTSTOCKLOCATIONNAME As String ="LASTSTOCKLOCATIONNAME"
	Public LINEPRICEEXCVAT As String ="LINEPRICEEXCVAT"
	Public TODATE As String ="TODATE"
	Public CLIENTPRICE As String ="CLIENTPRICE"

#End Region

End Module
End Namespace
