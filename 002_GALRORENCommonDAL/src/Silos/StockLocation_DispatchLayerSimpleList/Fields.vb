' Uppercase column names of the result set; ApplyLinq reads ISACTIVE to filter active rows.
Namespace Silos.StockLocation_DispatchLayerSimpleList
	Public Module Fields
		Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
		Public ISACTIVE As String = "ISACTIVE"
		Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
		Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
	End Module
End Namespace
