' Column-name strings for processed dispatch-order rows, each equal to its own identifier. They
' are public module variables, not constants, so assigning one changes the name for every reader.
Namespace Silos.Movement_DispatchOrderProcessedList
  Public Module Fields

#Region " Declarations "

    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    ''' <summary>
    ''' ISCURRENTUSER and ISRECENT share their names with CacheItem's two Boolean key properties.
    ''' </summary>
    Public ISCURRENTUSER As String = "ISCURRENTUSER"
    Public ISRECENT As String = "ISRECENT"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public MOVEMENTID As String = "MOVEMENTID"
    Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"
    Public ADDEDTEXT As String = "ADDEDTEXT"
    Public TOPARENTSTOCKLOCATIONID As String = "TOPARENTSTOCKLOCATIONID"
    Public TOSTOCKLOCATIONID As String = "TOSTOCKLOCATIONID"
    Public ISTODISPATCHLAYER As String = "ISTODISPATCHLAYER"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public DISPATCHAPPROVEDSTATUSNAME As String = "DISPATCHAPPROVEDSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    ''' <summary>
    ''' STOCKCAGESTOCKLOCATIONNAME and DISPATCHORDERID likewise match the other two key properties
    ''' and parameter names.
    ''' </summary>
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public ISTOSTOCKLAYER As String = "ISTOSTOCKLAYER"

#End Region

  End Module
End Namespace
