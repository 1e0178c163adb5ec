' Names the DataTable columns of the Asset_MissingStockLocationID data, and each string equals its
' field name. CacheItem.ApplyLinq reads eleven of these names to find the columns it filters; it
' does not read the rest.
Namespace Silos.Asset_MissingStockLocationID
''' <summary>
''' The members are Public fields, not constants, so any code can reassign one, and every later
''' lookup through that name then uses the new string.
''' </summary>
Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELID As String = "ASSETMODELID"
    ''' <summary>
    ''' ApplyLinq reads this column as String and upper-cases it for the case-insensitive serial
    ''' match.
    ''' </summary>
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    ''' <summary>
    ''' ApplyLinq reads the ID columns it filters as Integer?, so those columns must hold Int32
    ''' values or nulls.
    ''' </summary>
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public OWNERCLIENTID As String = "OWNERCLIENTID"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public LASTPROCESSEDBYUID As String = "LASTPROCESSEDBYUID"
    Public LASTPROCESSEDTEXT As String = "LASTPROCESSEDTEXT"
    Public LASTPROCESSEDUSERINITIALS As String = "LASTPROCESSEDUSERINITIALS"
    Public LASTPROCESSEDDATETIME As String = "LASTPROCESSEDDATETIME"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public MODELGROUPID As String = "MODELGROUPID"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public FILTERASSETSTATUSID As String = "FILTERASSETSTATUSID"
    Public RETURNREASONID As String = "RETURNREASONID"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
End Module
End Namespace
