Namespace Silos.ClientPriceItem
''' <summary>
''' Collection of field names common to Linq and SQL queries to avoid typo field name references
''' </summary>
''' <remarks>You can copy and paste output of usp_GenerateFieldsModule to regenerate</remarks>
Public Module Fields
    ''' <summary>
    ''' These are Public fields, not constants, so any assignment changes every lookup that uses
    ''' them.
    ''' </summary>
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTPRICE As String = "CLIENTPRICE"
    Public CLIENTPRICEID As String = "CLIENTPRICEID"
    Public CLIENTPRICEITEMID As String = "CLIENTPRICEITEMID"
    Public FROMDATE As String = "FROMDATE"
    Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ISCURRENT As String = "ISCURRENT"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public MARKUPPERCENT As String = "MARKUPPERCENT"
    Public TODATE As String = "TODATE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    ''' <summary>
    ''' ApplyLinq reads these three by name, and DataRow.Field throws if the column is missing from
    ''' MasterData.
    ''' </summary>
    Public ASSETMODELID As String = "ASSETMODELID"
    Public HAZARDGROUPID As String = "HAZARDGROUPID"
    Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
End Module
End Namespace
