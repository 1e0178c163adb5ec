' Column names used by CacheItem.ApplyLinq to read rows of the loaded table, so each value must
' match a column name in that table.
Namespace Silos.ModelGroupItem

Public Module Fields

    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CLIENTID As String = "CLIENTID"
    Public MODELGROUPID As String = "MODELGROUPID"
    Public MODELGROUPITEMID As String = "MODELGROUPITEMID"
    Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
    Public ISFOREIGNASSETMODELGROUP As String = "ISFOREIGNASSETMODELGROUP"
    Public ISSERVICECONTRACTMODELGROUP As String = "ISSERVICECONTRACTMODELGROUP"
    Public ISREPATASSETMODELGROUP As String = "ISREPATASSETMODELGROUP"
    Public ISNOTDEFAULT As String = "ISNOTDEFAULT"
End Module
End Namespace
