' Defines two column-name strings as public module fields, assignable rather than constant.
Namespace Silos.StockLocation_Validate
Public Module Fields
	
	Public RECORDSTATUS as String  = "RECORDSTATUS"
	Public STOCKLOCATIONNAME as String  = "STOCKLOCATIONNAME"
	
End Module
End Namespace
