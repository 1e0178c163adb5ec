' Public string fields, each holding its own name, e.g. ROWNO; as plain fields, not constants,
' they can be reassigned.
Namespace Silos.UndoDispatchApproval_InvalidImport
	Public Module Fields

		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public DISPATCHORDERID As String = "DISPATCHORDERID"
		Public ERRORMESSAGE As String = "ERRORMESSAGE"
		Public ROWNO As String = "ROWNO"
		Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
		Public UNDODISPATCHAPPROVALIMPORTID As String = "UNDODISPATCHAPPROVALIMPORTID"

	End Module
End Namespace
