' Names the simple-list result columns; ApplyLinq reads ASSETMODELID, ASSETTYPEID, HAZARDGROUPID
' and SMARTMETERGROUPID through these names when filtering cached rows.
Namespace Silos.ClientPrice_SimpleList
    Public Module Fields
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTPRICEID As String = "CLIENTPRICEID"
        Public CLIENTPRICEREF As String = "CLIENTPRICEREF"
        Public HAZARDGROUPID As String = "HAZARDGROUPID"
        Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
        Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
    End Module
End Namespace
