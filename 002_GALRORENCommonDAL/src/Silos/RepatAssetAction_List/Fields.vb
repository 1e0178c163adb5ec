' Column names for the list result rows; ApplyLinq in the list cache item reads OWNERCLIENTID and
' IMPORTSTATUSID from here to filter rows in memory.
Namespace Silos.RepatAssetAction_List
	Public Module Fields
		Public OWNERCLIENTID As String = "OWNERCLIENTID"
		Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"

		Public REPATASSETACTIONID As String = "REPATASSETACTIONID"
		Public ADDEDTEXT As String = "ADDEDTEXT"
		Public IMPORTSTATUSNAME As String = "IMPORTSTATUSNAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public SHORTACTIONTEXT As String = "SHORTACTIONTEXT"
		Public IMPORTSTATUSID As String = "IMPORTSTATUSID"
	End Module
End Namespace
