' These are the result-table column names; ApplyLinq reads the two flag columns through them.
Namespace Silos.SalesOrderLine_AdditionalAsset_ReportList
Public Module Fields
	Public ASSETTYPENAME As String = "ASSETTYPENAME"
	Public ISDISPOSAL As String = "ISDISPOSAL"
	Public ISTRIAGEREFURBISHMENT As String = "ISTRIAGEREFURBISHMENT"
	Public SALESORDERID As String = "SALESORDERID"
	Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
End Module
End Namespace
