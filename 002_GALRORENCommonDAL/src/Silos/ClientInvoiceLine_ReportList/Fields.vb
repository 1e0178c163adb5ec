' Column names of the report list result, each field holding its own name as text so callers can
' index MasterData rows through a named member instead of repeating literals.
Namespace Silos.ClientInvoiceLine_ReportList
	Public Module Fields
		Public ASSETMODELNAME As String = "ASSETMODELNAME"
		Public ASSETSERIALNO As String = "ASSETSERIALNO"
		Public ASSETTYPENAME As String = "ASSETTYPENAME"
		Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
		Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
		Public LOCATIONNAME As String = "LOCATIONNAME"
		Public PROCESSEDDATETIME As String = "PROCESSEDDATETIME"
		Public RETURNREASONNAME As String = "RETURNREASONNAME"
		Public TRACKINGCODE As String = "TRACKINGCODE"
		Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
		Public THNREPORTMODELGROUPNAME As String = "THNREPORTMODELGROUPNAME"
	End Module
End Namespace
