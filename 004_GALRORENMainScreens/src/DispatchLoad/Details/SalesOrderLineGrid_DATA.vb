Namespace DispatchLoad.Details

    Friend Module SalesOrderLineGrid_DATA
        'Populated with initial results upon screen load.
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        'How do we know that cache is "dirty" and needs re-querying?
        '  1. Date/time has passed the cutoff expiry time
        '  2. Data in cache has changed - can be tested using the check SQL. If this test query returns <> cached data source, its
        '     know that there is a change and re-query to update. (e.g. A new record is added and will be brought back in the next pull).
        Public Function IsValid() As Boolean
            ' This is Nothing until the grid's first load, so a missing item always forces a
            ' query.
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Common.Helpers.APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now()) <= 0 Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace
