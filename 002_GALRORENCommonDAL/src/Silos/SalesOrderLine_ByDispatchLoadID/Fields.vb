' Names the columns of the sales-order-line-by-dispatch-load result set as shared string fields,
' each holding its own name in upper case. Row lookups use these fields in place of literal column
' strings.
Namespace Silos.SalesOrderLine_ByDispatchLoadID
Public Module Fields

    Public ASSETID As String = "ASSETID"
    ''' <summary>
    ''' ASSETMODELID, ASSETTYPEID and DISPATCHTOCLIENTID are the columns that CacheItem.ApplyLinq
    ''' filters on, so they must match the result set's column names.
    ''' </summary>
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public DISPATCHLOADID As String = "DISPATCHLOADID"
    Public DISPATCHTOCLIENTNAME As String = "DISPATCHTOCLIENTNAME"
    Public DISPATCHTOCLIENTID As String = "DISPATCHTOCLIENTID"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public DISPATCHLAYERSTOCKLOCATIONFULLNAME As String = "DISPATCHLAYERSTOCKLOCATIONFULLNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public DISPATCHAPPROVEDSTATUSNAME As String = "DISPATCHAPPROVEDSTATUSNAME"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"


End Module
End Namespace
