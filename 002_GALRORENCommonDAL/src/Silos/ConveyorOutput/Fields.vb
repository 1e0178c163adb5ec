' Column-name strings for conveyor output results, each equal to its own name, covering the ID,
' lane, stock location, conveyor mode, dispatch order and asset details. Code reading the
' DataTable cached by ConveyorOutput's Get can use these in place of literal names.
Namespace Silos.ConveyorOutput
Public Module Fields

    Public ASSETCOUNT As String = "ASSETCOUNT"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public CONVEYORLANEID As String = "CONVEYORLANEID"
    Public FAILURECATEGORYNAME As String = "FAILURECATEGORYNAME"
    Public ID As String = "ID"
    Public MODELGROUPNAME As String = "MODELGROUPNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public RETURNREASONNAME As String = "RETURNREASONNAME"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public CONVEYORMODEID As String = "CONVEYORMODEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"

End Module
End Namespace
