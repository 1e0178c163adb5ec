' Column-name strings for this result set; ApplyLinq's filter reads ISACTIVE.
Namespace Silos.AssetModel_InclAllModels
    Public Module Fields

        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ISACTIVE As String = "ISACTIVE"

    End Module
End Namespace
