' Names the result-set columns of the asset storage summary procedure as string constants for
' looking up DataRow fields. ApplyLinq filters cached rows through the ASSETMODELID and
' ASSETTYPEID entries, so these must match the returned column names exactly.
Namespace Silos.AssetStorage_Summary_ReportList
Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
    Public TOTALSTORAGEDAYCOUNT As String = "TOTALSTORAGEDAYCOUNT"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
End Module
End Namespace
