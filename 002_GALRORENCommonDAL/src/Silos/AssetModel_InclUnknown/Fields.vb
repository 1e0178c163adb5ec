' Column names of the asset model result set; ApplyLinq reads ISACTIVE by this name.
Namespace Silos.AssetModel_InclUnknown
    Public Module Fields
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public HASMODULESERIALNO As String = "HASMODULESERIALNO"
        Public ISACTIVE As String = "ISACTIVE"
    End Module
End Namespace
