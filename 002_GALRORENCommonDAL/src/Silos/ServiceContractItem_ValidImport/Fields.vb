' Column names for valid-import rows; each public field holds its own name as its value.
Namespace Silos.ServiceContractItem_ValidImport

	Public Module Fields

		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public IMPORTITEMID As String = "IMPORTITEMID"
		Public ROWNO As String = "ROWNO"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
		Public ASSETTYPENAME As String = "ASSETTYPENAME"

	End Module

End Namespace
