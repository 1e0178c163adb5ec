' Column names for the rows the action-list procedure returns, each string equal to its field
' name. They are Public fields rather than constants, so code can reassign them at run time.
Namespace Silos.SalesOrderLine_RepatAssetActionList
Public Module Fields
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public REPATASSETACTIONID As String = "REPATASSETACTIONID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public REPATASSETDECISIONNAME As String = "REPATASSETDECISIONNAME"
End Module
End Namespace
