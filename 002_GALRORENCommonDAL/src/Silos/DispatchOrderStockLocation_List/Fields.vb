Namespace Silos.DispatchOrderStockLocation_List
    ''' <summary>
    ''' Column names of the DispatchOrderStockLocation_List result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' The names are upper case, but DataTable column lookup ignores case when no two names
        ''' differ only by case, so they still find mixed-case columns.
        ''' </summary>
        Public AVAILABLETOPROCESSDATE As String = "AVAILABLETOPROCESSDATE"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public DISPATCHORDERASSETCOUNT As String = "DISPATCHORDERASSETCOUNT"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public DISPATCHORDERNOTEXT As String = "DISPATCHORDERNOTEXT"
        ''' <summary>
        ''' This column, together with LOCATIONID, STOCKCAGESTOCKLOCATIONNAME,
        ''' HANDLINGUNITSTOCKLOCATIONNAME and STOCKLOCATIONSTOCKLOCATIONID, matches one of the five
        ''' CacheItem filters.
        ''' </summary>
        Public DISPATCHORDERPRIORITYID As String = "DISPATCHORDERPRIORITYID"
        Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
        Public LOCATIONID As String = "LOCATIONID"
        Public PRIORITYNAME As String = "PRIORITYNAME"
        Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
        ''' <summary>
        ''' A different column from STOCKLOCATIONSTOCKLOCATIONID, which is the one sent as a filter.
        ''' </summary>
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONSTOCKLOCATIONID As String = "STOCKLOCATIONSTOCKLOCATIONID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module
End Namespace
