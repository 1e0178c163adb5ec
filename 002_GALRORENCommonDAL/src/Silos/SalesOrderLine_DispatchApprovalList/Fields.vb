' Holds one string key per field of the dispatch approval list, and each key's value is the same
' upper-case text as its member name, so code can refer to a field through a compiled name rather
' than a repeated literal. The members are module-level variables, not constants, and get their
' values when the module first loads.
Namespace Silos.SalesOrderLine_DispatchApprovalList
''' <summary>
''' Most keys come in ID and NAME pairs, such as ASSETTYPEID with ASSETTYPENAME, or MODELGROUPID
''' with MODELGROUPNAME.
''' </summary>
Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public ISSELECTED As String = "ISSELECTED"
    Public OWNERCLIENTID As String = "OWNERCLIENTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MANUFACTURERID As String = "MANUFACTURERID"
    Public LOCATIONID As String = "LOCATIONID"
    Public ISALLCRITICALFAIL As String = "ISALLCRITICALFAIL"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    ''' <summary>
    ''' The FILTER prefix appears only on the ID keys: the name that goes with
    ''' FILTERASSETMATCHTYPEID is ASSETMATCHTYPENAME, which has no prefix.
    ''' </summary>
    Public FILTERASSETMATCHTYPEID As String = "FILTERASSETMATCHTYPEID"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    ''' <summary>
    ''' ISINSTORAGE and ISNOTINSTORAGE are two separate keys, not one flag read two ways.
    ''' </summary>
    Public ISINSTORAGE As String = "ISINSTORAGE"
    Public ISNOTINSTORAGE As String = "ISNOTINSTORAGE"
    Public FAILURECATEGORYID As String = "FAILURECATEGORYID"
    Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
    ''' <summary>
    ''' FILTERASSETSTATUSID has no FILTER-prefixed name key; the only status name here is
    ''' ASSETSTATUSNAME.
    ''' </summary>
    Public FILTERASSETSTATUSID As String = "FILTERASSETSTATUSID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
    Public REPATASSETDECISIONID As String = "REPATASSETDECISIONID"
    Public REPATASSETDECISIONNAME As String = "REPATASSETDECISIONNAME"
    Public ISREPATRIATION As String = "ISREPATRIATION"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public STOCKLOCATIONFULLNAME As String = "STOCKLOCATIONFULLNAME"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public RETURNREASONID As String = "RETURNREASONID"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
    Public MODELGROUPID As String = "MODELGROUPID"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
End Module
End Namespace
