' Column names for invalid-import rows; each public field holds its own name as its value and, not
' being a constant, can be reassigned.
Namespace Silos.ServiceContractItem_InvalidImport

	Public Module Fields

		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public ERRORMESSAGE As String = "ERRORMESSAGE"
		Public IMPORTITEMID As String = "IMPORTITEMID"
		Public ROWNO As String = "ROWNO"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
		Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
		Public ASSETTYPENAME As String = "ASSETTYPENAME"

	End Module

End Namespace
