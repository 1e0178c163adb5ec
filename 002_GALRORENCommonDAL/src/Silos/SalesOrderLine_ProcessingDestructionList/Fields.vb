' Supplies the column names of the destruction list rows as module fields. Each value is identical
' to its field name, so callers can read DataTable columns through these names instead of typing
' the text each time.
Namespace Silos.SalesOrderLine_ProcessingDestructionList

	Public Module Fields
		Public ASSETMODELID As String = "ASSETMODELID"
		Public ASSETMODELNAME As String = "ASSETMODELNAME"
		Public ASSETTYPEID As String = "ASSETTYPEID"
		Public ASSETTYPENAME As String = "ASSETTYPENAME"
		Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
		Public DESTROYEDDATE As String = "DESTROYEDDATE"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public SALESORDERNO As String = "SALESORDERNO"
		Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
		Public ASSETREPORTSTATUSNAME As String = "ASSETREPORTSTATUSNAME"
		Public SERVICETYPEID As String = "SERVICETYPEID"
		Public SERVICETYPENAME As String = "SERVICETYPENAME"
		Public DESTRUCTIONCERTIFICATENO As String = "DESTRUCTIONCERTIFICATENO"
		Public ISFOREIGNASSET As String = "ISFOREIGNASSET"
	End Module

End Namespace
