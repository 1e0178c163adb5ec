' Column name strings for the rows this silo's procedure returns.
Namespace Silos.AssetType_RepatAssetDecisionInProgress

Public Module Fields
    Public ASSETTYPEFULLNAME As String = "ASSETTYPEFULLNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CLIENTID As String = "CLIENTID"

End Module

End Namespace
