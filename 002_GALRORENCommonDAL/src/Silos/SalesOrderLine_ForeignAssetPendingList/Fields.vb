Namespace Silos.SalesOrderLine_ForeignAssetPendingList
    ''' <summary>
    ''' Column names of the SalesOrderLine_ForeignAssetPendingList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' DataTable column lookup ignores case when no two names differ only by case, so these
        ''' upper-case names still find mixed-case columns.
        ''' </summary>
        Public ASSETID As String = "ASSETID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        ''' <summary>
        ''' ASSETSERIALNO, ASSETTYPEID, CONSIGNMENTCLIENTID, LOCATIONID, SALESORDERID and
        ''' FOREIGNASSETSTATUSID are the columns matching the six CacheItem filters.
        ''' </summary>
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
        Public COMPOSITEDELIVERYDATE As String = "COMPOSITEDELIVERYDATE"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        ''' <summary>
        ''' Holds a date and time value, not a flag.
        ''' </summary>
        Public FOREIGNASSETCONSIGNMENTCLIENTEMAILSENTDATETIME As String = "FOREIGNASSETCONSIGNMENTCLIENTEMAILSENTDATETIME"
        ''' <summary>
        ''' FOREIGNASSETSTATUSID is the filtered ID; FOREIGNASSETSTATUSNAME is the text that goes
        ''' with it.
        ''' </summary>
        Public FOREIGNASSETSTATUSID As String = "FOREIGNASSETSTATUSID"
        Public FOREIGNASSETSTATUSNAME As String = "FOREIGNASSETSTATUSNAME"
        Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MODULESERIALNO As String = "MODULESERIALNO"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
        Public SALESORDERID As String = "SALESORDERID"
        ''' <summary>
        ''' Unlike SALESORDERID, this column is not one of the filters.
        ''' </summary>
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module
End Namespace
