' Column name constants for AssetPreCheckInItem data; each holds its own upper-case name as its
' value.
Namespace Silos.AssetPreCheckInItem
Public Module Fields
    Public ASSETPRECHECKINID As String = "ASSETPRECHECKINID"
    Public ASSETPRECHECKINITEMID As String = "ASSETPRECHECKINITEMID"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    ''' <summary>
    ''' TRACKINGCODE and CONSIGNMENTCLIENTID are not parameters of API.Save.
    ''' </summary>
    Public TRACKINGCODE As String = "TRACKINGCODE"
    Public WORKREQATCHECKINYNANSWERID As String = "WORKREQATCHECKINYNANSWERID"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
End Module
End Namespace
