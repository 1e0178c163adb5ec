' Column names of the search procedure's result set, used as keys for row.Field lookups. Only
' SALESORDERLINEID is read by the filter shown here. These are public fields rather than
' constants, so other code can reassign them.
Namespace Silos.SalesOrderLine_ProcessingSearch
Public Module Fields
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MODULESERIALNO As String = "MODULESERIALNO"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
End Module
End Namespace
