' Column names for service contract item list rows, each field holding its own name; ApplyLinq
' reads ISACTIVE and ISNOTACTIVE from every row as Boolean.
Namespace Silos.ServiceContractItem_List

	Public Module Fields

		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
		Public SERVICECONTRACTITEMID As String = "SERVICECONTRACTITEMID"
		Public ADDEDTEXT As String = "ADDEDTEXT"
		Public REMOVEDTEXT As String = "REMOVEDTEXT"
		Public ISACTIVE As String = "ISACTIVE"
		Public ISNOTACTIVE As String = "ISNOTACTIVE"
		Public ASSETTYPENAME As String = "ASSETTYPENAME"

	End Module

End Namespace
