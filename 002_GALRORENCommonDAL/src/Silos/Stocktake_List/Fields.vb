' Column names of the Stocktake_List result set, used as DataRow field keys when ApplyLinq filters
' cached rows in memory; only the five ID and reference columns it filters on are read there.
Namespace Silos.Stocktake_List
Public Module Fields

	Public LOCATIONID As String = "LOCATIONID"
	Public LOCATIONNAME As String = "LOCATIONNAME"
	Public STOCKTAKEID As String = "STOCKTAKEID"
	Public STOCKTAKEREF As String = "STOCKTAKEREF"
	Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"
	Public STOCKTAKETYPENAME As String = "STOCKTAKETYPENAME"
	Public STOCKTAKEDATE As String = "STOCKTAKEDATE"
	Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
	Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
	Public STOCKTAKESTATUSID As String = "STOCKTAKESTATUSID"
	Public STOCKTAKESTATUSNAME As String = "STOCKTAKESTATUSNAME"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
