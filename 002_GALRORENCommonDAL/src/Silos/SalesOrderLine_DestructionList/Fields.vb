' Column names of the destruction list rows, kept as strings so DataTable lookups all use one
' spelling. They are public module variables, not constants, so any code can reassign them and
' every later lookup would follow the new value.
Namespace Silos.SalesOrderLine_DestructionList
  Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public DESTRUCTIONAPPROVEDDATE As String = "DESTRUCTIONAPPROVEDDATE"
    Public SERVICECONTRACTFULLNAME As String = "SERVICECONTRACTFULLNAME"
    ''' <summary>
    ''' DESTROYEDDATE and STOCKLOCATIONNAME share their names with the DestroyedDate and
    ''' StockLocationName parameters that Get sends to the procedure.
    ''' </summary>
    Public DESTROYEDDATE As String = "DESTROYEDDATE"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public ISDESTRUCTIONAPPROVED As String = "ISDESTRUCTIONAPPROVED"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
  End Module

End Namespace
