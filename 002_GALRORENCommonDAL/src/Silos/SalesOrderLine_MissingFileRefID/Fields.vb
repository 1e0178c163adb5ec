' Column names used to read rows of the SalesOrderLine_MissingFileRefID result table; each value
' is its own name in capitals. CacheItem.ApplyLinq passes the ID, serial-number and stock-layer
' names to row.Field, so those values must name columns in MasterData or the filter fails.
Namespace Silos.SalesOrderLine_MissingFileRefID
Public Module Fields
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSID As String = "ASSETSTATUSID"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public OWNERCLIENTID As String = "OWNERCLIENTID"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
    ''' <summary>
    ''' CHECKEDINDATE, STOCKCAGESTOCKLOCATIONNAME and LOCATIONID name columns that ApplyLinq does
    ''' not filter on, even though CacheItem holds criteria for them.
    ''' </summary>
    Public CHECKEDINDATE As String = "CHECKEDINDATE"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public STOCKLAYERSTOCKLOCATIONNAME As String = "STOCKLAYERSTOCKLOCATIONNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
End Module
End Namespace
