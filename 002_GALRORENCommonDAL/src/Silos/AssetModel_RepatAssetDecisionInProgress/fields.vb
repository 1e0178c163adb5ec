' Public module variables that hold upper-case column-name strings for this namespace.
Namespace Silos.AssetModel_RepatAssetDecisionInProgress
Public Module Fields

    Public ASSETMODELFULLNAME As String = "ASSETMODELFULLNAME"
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CLIENTID As String = "CLIENTID"

End Module
End Namespace
