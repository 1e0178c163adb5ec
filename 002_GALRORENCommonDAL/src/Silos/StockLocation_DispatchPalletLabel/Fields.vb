' Names the columns of the label query result as public module strings, each equal to its own
' name, so callers can read DataTable fields without typing literals.
Namespace Silos.StockLocation_DispatchPalletLabel

Public Module Fields

	Public ADDEDDATETIME As String = "ADDEDDATETIME"
	Public COMPOSITECONSIGNMENTCLIENTNAME As String = "COMPOSITECONSIGNMENTCLIENTNAME"
	Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
	Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
	Public DISPATCHTOCLIENTNAME As String = "DISPATCHTOCLIENTNAME"
	Public DISPATCHTOSHORTADDRESS As String = "DISPATCHTOSHORTADDRESS"
	Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
	Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
	Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"
	Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"

End Module

End Namespace
