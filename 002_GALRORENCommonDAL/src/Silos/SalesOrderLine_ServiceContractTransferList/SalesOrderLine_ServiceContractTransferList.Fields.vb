' Names the MasterData columns of the transfer list as upper-case strings equal to their own
' identifiers. This lets DataRow lookups, such as the row.Field calls in ApplyLinq, share one
' spelling.
Namespace Silos.SalesOrderLine_ServiceContractTransferList

Public Module Fields

#Region " Properties "

    ''' <summary>
    ''' These are Public variables, not constants, so an assignment at run time changes the column
    ''' name that every reader of the module sees.
    ''' </summary>
    Public ASSETID As String = "ASSETID"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public CURRENTSALESORDERID As String = "CURRENTSALESORDERID"
    Public CURRENTSERVICECONTRACTID As String = "CURRENTSERVICECONTRACTID"
    Public CURRENTSERVICECONTRACTNAME As String = "CURRENTSERVICECONTRACTNAME"
    Public FILTERASSETSTATUSID As String = "FILTERASSETSTATUSID"
    ''' <summary>
    ''' ISNOTPENDINGTRANSFER and ISPENDINGTRANSFER are separate columns; ApplyLinq filters on
    ''' ISNOTPENDINGTRANSFER, read as a non-nullable Boolean.
    ''' </summary>
    Public ISNOTPENDINGTRANSFER As String = "ISNOTPENDINGTRANSFER"
    Public ISPENDINGTRANSFER As String = "ISPENDINGTRANSFER"
    Public ISSELECTED As String = "ISSELECTED"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public PENDINGTRANSFERSALESORDERID As String = "PENDINGTRANSFERSALESORDERID"
    Public PENDINGTRANSFERSALESORDERNO As String = "PENDINGTRANSFERSALESORDERNO"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    ''' <summary>
    ''' ApplyLinq reads seven of these names: ASSETMODELID, ASSETSERIALNO, CURRENTSALESORDERID,
    ''' CURRENTSERVICECONTRACTID, ISNOTPENDINGTRANSFER, MANUFACTURERID and this one.
    ''' </summary>
    Public CRITICALFAILURECATEGORYID As String = "CRITICALFAILURECATEGORYID"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"

#End Region

End Module

End Namespace
