' Column-name strings for this result set, each equal to its own field name.
Namespace Silos.AssetModel_ForeignAssetDecisionInProgress
    Public Module Fields
        Public ASSETMODELFULLNAME As String = "ASSETMODELFULLNAME"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"
    End Module
End Namespace
