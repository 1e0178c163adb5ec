' Names the columns of the ClientPrice_List result set as strings, each equal to its member name,
' so rows can be read by column name without repeating literals. The values are plain public
' fields in a module, not constants, so one shared copy serves every caller.
Namespace Silos.ClientPrice_List
    Public Module Fields
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTPRICEID As String = "CLIENTPRICEID"
        Public HAZARDGROUPID As String = "HAZARDGROUPID"
        Public HAZARDGROUPNAME As String = "HAZARDGROUPNAME"
        Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
        Public SMARTMETERGROUPNAME As String = "SMARTMETERGROUPNAME"
        ''' <summary>
        ''' These come in opposite pairs, such as ISCOSTPLUS with ISNOTCOSTPLUS and
        ''' HASCLIENTPRICEITEM with HASNOCLIENTPRICEITEM; each member of a pair is a separate column
        ''' name.
        ''' </summary>
        Public ISCOSTPLUS As String = "ISCOSTPLUS"
        Public ISNOTCOSTPLUS As String = "ISNOTCOSTPLUS"
        Public CLIENTPRICE As String = "CLIENTPRICE"
        Public CLIENTPRICEITEMID As String = "CLIENTPRICEITEMID"
        Public CURRENTFROMDATE As String = "CURRENTFROMDATE"
        Public FROMDATE As String = "FROMDATE"
        Public HASCLIENTPRICEITEM As String = "HASCLIENTPRICEITEM"
        Public HASNOCLIENTPRICEITEM As String = "HASNOCLIENTPRICEITEM"
        Public MARKUPPERCENT As String = "MARKUPPERCENT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public INVOICEPRICEBASISNAME As String = "INVOICEPRICEBASISNAME"
        Public HASCLIENTPRICE As String = "HASCLIENTPRICE"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public CLIENTPRICEREF As String = "CLIENTPRICEREF"
    End Module
End Namespace
