' Names the asset event result columns as module-level strings, each equal to its member name, so
' code in this namespace can read a DataRow column by name instead of repeating the literal. The
' fields are Public variables rather than constants.
Namespace Silos.AssetEvent
    Public Module Fields
        Public ASSETEVENTTYPENAME As String = "ASSETEVENTTYPENAME"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public DISPATCHLOADNOTEXT As String = "DISPATCHLOADNOTEXT"
        Public DISPATCHORDERFULLNAME As String = "DISPATCHORDERFULLNAME"
        Public DISPATCHTOFULLADDRESS As String = "DISPATCHTOFULLADDRESS"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public PROCESSEDDATETIME As String = "PROCESSEDDATETIME"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public THNREPORTMODELGROUPNAME As String = "THNREPORTMODELGROUPNAME"
        Public TRACKINGCODE As String = "TRACKINGCODE"
    End Module
End Namespace
