' Collects client invoice line column names as public String fields of one module, each value
' spelled exactly like its field name. Because a module's members are shared, code that imports
' this namespace reads them as Fields.NAME without creating anything. There is no logic, call
' order or state here beyond these values.
Namespace Silos.ClientInvoiceLine
    ''' <summary>
    ''' The brackets only escape the identifier, so the module is still named Fields. The two API
    ''' namespaces below declare their own Fields modules with overlapping names, so which one an
    ''' unqualified Fields means depends on the caller's imports.
    ''' </summary>
    Public Module [Fields]
        ''' <summary>
        ''' These are Public fields rather than Const, so each value is read at run time and can be
        ''' reassigned from any code, and every reader then sees the new string.
        ''' </summary>
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELID As String = "ASSETMODELID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTINVOICELINEID As String = "CLIENTINVOICELINEID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTPRICEID As String = "CLIENTPRICEID"
        Public CLIENTPRICEREF As String = "CLIENTPRICEREF"
        ''' <summary>
        ''' COMPOSITESTARTDATE and COMPOSITEENDDATE are separate strings from FROMDATE and TODATE
        ''' below, so each of the four names stands for its own column text.
        ''' </summary>
        Public COMPOSITEENDDATE As String = "COMPOSITEENDDATE"
        Public COMPOSITESTARTDATE As String = "COMPOSITESTARTDATE"
        Public DISPATCHLOADID As String = "DISPATCHLOADID"
        Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
        Public FAILURECODE As String = "FAILURECODE"
        Public FROMDATE As String = "FROMDATE"
        Public HAZARDGROUPID As String = "HAZARDGROUPID"
        Public HAZARDGROUPNAME As String = "HAZARDGROUPNAME"
        Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public ITEMQTY As String = "ITEMQTY"
        Public NOOFDAYS As String = "NOOFDAYS"
        Public PROCESSEDDATE As String = "PROCESSEDDATE"
        Public PROCESSEDDATETIME As String = "PROCESSEDDATETIME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public SERVICEITEMNAME As String = "SERVICEITEMNAME"
        Public SMARTMETERGROUPID As String = "SMARTMETERGROUPID"
        Public SMARTMETERGROUPNAME As String = "SMARTMETERGROUPNAME"
        Public TODATE As String = "TODATE"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CERTIFICATENO As String = "CERTIFICATENO"
        Public DISPATCHLOADNO As String = "DISPATCHLOADNO"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
        Public ISASSETACTIVITY As String = "ISASSETACTIVITY"
        Public ISASSETSTORAGE As String = "ISASSETSTORAGE"
        Public ISALLRESORTANDPALLETISATION As String = "ISALLRESORTANDPALLETISATION"
        Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
        Public DESTRUCTIONCERTIFICATEID As String = "DESTRUCTIONCERTIFICATEID"
        Public STOCKTAKEREF As String = "STOCKTAKEREF"
        ''' <summary>
        ''' HASCLIENTINVOICEID, HASCLIENTPRICE and HASNOCLIENTPRICE are plain name strings like the
        ''' rest. Nothing in this module links them to CLIENTINVOICEID or CLIENTPRICEID.
        ''' </summary>
        Public HASCLIENTINVOICEID As String = "HASCLIENTINVOICEID"
        Public ISTRANSPORTINBOUNDCOSTPLUSBASIS As String = "ISTRANSPORTINBOUNDCOSTPLUSBASIS"
        Public ISTRANSPORTOUTBOUNDCOSTPLUSBASIS As String = "ISTRANSPORTOUTBOUNDCOSTPLUSBASIS"
        Public INVOICEREF As String = "INVOICEREF"
        Public HAZARDOUSBATTERYCONSIGNMENTCLIENTID As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTID"
        Public HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME"
        Public CLIENTINVOICELINESTATUSNAME As String = "CLIENTINVOICELINESTATUSNAME"
        Public ISTONNEDESTROYED As String = "ISTONNEDESTROYED"
        Public HASCLIENTPRICE As String = "HASCLIENTPRICE"
        Public HASNOCLIENTPRICE As String = "HASNOCLIENTPRICE"
        Public CLIENTINVOICEGROUPID As String = "CLIENTINVOICEGROUPID"
        ''' <summary>
        ''' Field order carries no meaning. Lookups go by name, so new names can be appended
        ''' anywhere.
        ''' </summary>
        Public CLIENTINVOICEGROUPNAME As String = "CLIENTINVOICEGROUPNAME"
    End Module
End Namespace
