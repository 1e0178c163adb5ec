' Holds the column names of the stored procedure's result table as strings, so row lookups use one
' shared spelling. CacheItem.ApplyLinq reads three of them to filter rows.
Namespace Silos.DestructionCertificate_WebList
Public Module Fields

    Public ASSETFILEREFID As String = "ASSETFILEREFID"
    Public ASSETQTY As String = "ASSETQTY"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CERTIFICATEFILEREFID As String = "CERTIFICATEFILEREFID"
    Public CERTIFICATENOTEXT As String = "CERTIFICATENOTEXT"
    ''' <summary>
    ''' ApplyLinq keeps a row when this column is null or is in the web user's row-security client
    ''' list.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public DESTROYEDDATE As String = "DESTROYEDDATE"
    Public DESTRUCTIONCERTIFICATEID As String = "DESTRUCTIONCERTIFICATEID"
    Public SIGNEDTEXT As String = "SIGNEDTEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public WEIGHT As String = "WEIGHT"

    Public SALESORDERNO As String = "SALESORDERNO"

End Module
End Namespace
