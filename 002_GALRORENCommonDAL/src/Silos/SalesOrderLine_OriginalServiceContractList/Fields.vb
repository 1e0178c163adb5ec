Namespace Silos.SalesOrderLine_OriginalServiceContractList
    ''' <summary>
    ''' Column names of the SalesOrderLine_OriginalServiceContractList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' These are plain Public fields rather than constants. Each can be read unqualified
        ''' wherever the namespace is imported, and each can be reassigned at run time.
        ''' </summary>
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public ISSELECTED As String = "ISSELECTED"
        Public ORIGINALASSETMODELID As String = "ORIGINALASSETMODELID"
        Public ORIGINALASSETMODELNAME As String = "ORIGINALASSETMODELNAME"
        Public ORIGINALASSETTYPEID As String = "ORIGINALASSETTYPEID"
        Public ORIGINALASSETTYPENAME As String = "ORIGINALASSETTYPENAME"
        Public ORIGINALMANUFACTURERID As String = "ORIGINALMANUFACTURERID"
        Public ORIGINALMANUFACTURERNAME As String = "ORIGINALMANUFACTURERNAME"
        Public ORIGINALMANUFACTUREYEAR As String = "ORIGINALMANUFACTUREYEAR"
        Public ORIGINALSERVICECONTRACTFULLNAME As String = "ORIGINALSERVICECONTRACTFULLNAME"
        Public SALESORDERID As String = "SALESORDERID"
        ''' <summary>
        ''' SALESORDERLINEID has no matching filter on CacheItem; it appears only as a column of the
        ''' results.
        ''' </summary>
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
    End Module
End Namespace
