' Holds the column names of the pending report file result set as module-level strings, so callers
' can read MasterData columns without literals.
Namespace Silos.ReportFile_Pending

	Public Module Fields
		Public CLIENTID As String = "CLIENTID"
		Public CLIENTREF As String = "CLIENTREF"
		Public FROMDATE As String = "FROMDATE"
		Public REPORTFILEID As String = "REPORTFILEID"
		Public REPORTTYPEID As String = "REPORTTYPEID"
		Public REPORTTYPENAME As String = "REPORTTYPENAME"
		Public TODATE As String = "TODATE"
		Public DATERANGETEXT As String = "DATERANGETEXT"
		Public ISMONTH As String = "ISMONTH"
	End Module

End Namespace
