' Column-name constants for AssetPreCheckIn data, each value being the upper-case name of its
' field.
Namespace Silos.AssetPreCheckIn

    Public Module Fields

        Public ASSETPRECHECKINID As String = "ASSETPRECHECKINID"
        Public RETURNREASONID  As String = "RETURNREASONID"
        Public TRACKINGCODE  As String = "TRACKINGCODE"
        Public CONSIGNMENTCLIENTID  As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME  As String = "CONSIGNMENTCLIENTNAME"
    End Module

End Namespace
