' Column names for the invalid-import result rows, held as public mutable module fields rather
' than constants.
Namespace Silos.RepatAssetAction_InvalidImport
	Public Module Fields
		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public ERRORMESSAGE As String = "ERRORMESSAGE"
		Public ROWNO As String = "ROWNO"
		Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"

		Public REPATASSETACTIONID As String = "REPATASSETACTIONID"
		Public REPATASSETACTIONIMPORTID As String = "REPATASSETACTIONIMPORTID"
	End Module
End Namespace
