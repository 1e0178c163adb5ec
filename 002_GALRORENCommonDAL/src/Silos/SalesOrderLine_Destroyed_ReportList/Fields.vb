' Column name strings for the report: asset type, sales order and total asset count.
Namespace Silos.SalesOrderLine_Destroyed_ReportList
	Public Module Fields
		Public ASSETTYPENAME As String = "ASSETTYPENAME"
		Public SALESORDERID As String = "SALESORDERID"
		Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
	End Module
End Namespace
