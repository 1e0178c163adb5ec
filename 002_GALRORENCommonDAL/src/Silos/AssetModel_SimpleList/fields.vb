' Column names read by CacheItem.ApplyLinq. ASSETMODELID, ASSETTYPEID and ISACTIVE must exist in
' the procedure's result columns.
Namespace Silos.AssetModel_SimpleList
Public Module Fields

    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public HASMODULESERIALNO As String = "HASMODULESERIALNO"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ISACTIVE As String = "ISACTIVE"

End Module
End Namespace
