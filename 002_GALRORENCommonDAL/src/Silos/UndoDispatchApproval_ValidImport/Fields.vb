' Public string fields, each holding its own name, e.g. DISPATCHORDERID; they are reassignable,
' not constants.
Namespace Silos.UndoDispatchApproval_ValidImport
	Public Module Fields

		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public DISPATCHORDERID As String = "DISPATCHORDERID"
		Public ROWNO As String = "ROWNO"
		Public UNDODISPATCHAPPROVALIMPORTID As String = "UNDODISPATCHAPPROVALIMPORTID"

	End Module
End Namespace
