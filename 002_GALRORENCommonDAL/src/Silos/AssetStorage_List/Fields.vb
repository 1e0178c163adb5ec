' Holds the column names of the asset storage list result set as public module-level strings, so
' any code that reads those columns, such as the asset model and type filter in the cache item,
' looks each one up through the same shared name.
Namespace Silos.AssetStorage_List
Public Module Fields
    ''' <summary>
    ''' Each value is a public field, not a constant, so assigning a new string at run time changes
    ''' the column that every later lookup reads.
    ''' </summary>
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CHECKEDINDATETIME As String = "CHECKEDINDATETIME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public STORAGEDAYCOUNT As String = "STORAGEDAYCOUNT"
    Public STOCKLAYERSTOCKLOCATIONFULLNAME As String = "STOCKLAYERSTOCKLOCATIONFULLNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
End Module
End Namespace
