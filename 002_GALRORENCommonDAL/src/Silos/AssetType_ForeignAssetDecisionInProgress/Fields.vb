' Column names for rows in this silo's ClientID-filtered asset-type result set.
Namespace Silos.AssetType_ForeignAssetDecisionInProgress
    Public Module Fields

        Public ASSETTYPEFULLNAME As String = "ASSETTYPEFULLNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"

    End Module
End Namespace
