' Column names of this result set, held as public String fields that callers can reassign.
Namespace Silos.ConsignmentClient_RepatAssetDecisionInProgress
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CONSIGNMENTCLIENTFULLNAME As String = "CONSIGNMENTCLIENTFULLNAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
End Module
End Namespace
