' Holds the column names of the stocktake asset list result table as public string fields;
' CacheItem.ApplyLinq reads its four ID columns from each row through these names.
Namespace Silos.SalesOrderLine_ProcessingStocktakeAssetList
Public Module Fields
	Public ASSETMODELID As String = "ASSETMODELID"
	Public ASSETMODELNAME As String = "ASSETMODELNAME"
	Public ASSETREPORTSTATUSNAME As String = "ASSETREPORTSTATUSNAME"
	Public ASSETSERIALNO As String = "ASSETSERIALNO"
	Public ASSETTYPEID As String = "ASSETTYPEID"
	Public ASSETTYPENAME As String = "ASSETTYPENAME"
	Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
	Public SALESORDERNO As String = "SALESORDERNO"
	Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
	Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
	Public SERVICETYPEID As String = "SERVICETYPEID"
	Public SERVICETYPENAME As String = "SERVICETYPENAME"
	Public STOCKCAGERESORTDATE As String = "STOCKCAGERESORTDATE"
End Module
End Namespace
