' Upper-case field-name strings for ClientPrice data, each holding its own name.
Namespace Silos.ClientPrice
  Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTPRICEID As String = "CLIENTPRICEID"
    Public HAZARDGROUPID As String = "HAZARDGROUPID"
    Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
    Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
    ''' <summary>
    ''' The seven fields above match Save's parameters; these four have no Save counterpart.
    ''' </summary>
    Public CLIENTPRICEREF As String = "CLIENTPRICEREF"
    Public HASSMARTMETERGROUP As String = "HASSMARTMETERGROUP"
    Public ISCOSTPLUS As String = "ISCOSTPLUS"
    Public ISNOTCOSTPLUS As String = "ISNOTCOSTPLUS"
  End Module
End Namespace
