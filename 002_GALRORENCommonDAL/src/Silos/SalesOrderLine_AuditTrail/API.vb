' Fetches audit trail rows for sales order lines, keyed by an optional SalesOrderLineID and
' AssetID, through a stored procedure, with an in-memory cache per API instance. Get purges
' expired entries and then searches the cache. A complete entry fetched without a SalesOrderLineID
' can serve requests for any line with the same AssetID. On a miss it runs the procedure, trims
' rows to the configured limit and caches the result. Every successful path ends in
' CacheItem.ApplyLinq, which returns a separate copy whose rows are filtered to the requested
' SalesOrderLineID.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_AuditTrail

    Public Class API

        ''' <summary>
        ''' Connection details for every database call Get makes; fixed at construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Cached results for this instance, shared by all calls to Get on it.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_AuditTrail"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Exactly one entry must carry the ID; duplicates from fetches in the same tick
                ' make this False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function [Get](Optional ByVal SalesOrderLineID As Integer? = Nothing, Optional ByVal AssetID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(SalesOrderLineID, AssetID) With {.ProcName = "usp_GetSalesOrderLine_AuditTrail",
                                                         .RootName = "SalesOrderLine_AuditTrail",
                                                         .RootDisplayName = "SalesOrderLine_AuditTrail"}
            Dim lastException As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'clear expired items from cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim cachedItem As CacheItem = Nothing
                    If CacheItemList.TryTake(cachedItem) AndAlso cachedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(cachedItem)
                Next
                'get matching item from cache
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry may lack rows, so it is reused only when both keys pass
                    ' ExactMatch against the request.
                    If cachedItem.IsMaxRows Then
                        If Not ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) OrElse
                           Not ExactMatch(cachedItem.AssetID, AssetID) Then Continue For
                        result = cachedItem
                        Exit For
                    Else
                        If cachedItem.SalesOrderLineID Is Nothing OrElse
                           ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then
                            If ExactMatch(cachedItem.AssetID, AssetID) Then
                                result = cachedItem
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' No MasterData means no cache entry qualified, so the procedure runs with both
                ' requested keys.
                If result.MasterData Is Nothing Then
                    'Is not cached, need to execute stored procedure
                    result.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit come from the data layer's
                    ' per-procedure settings.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AuditTrail)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AuditTrail)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AuditTrail)
                    Dim conn As New Framework.Connection
                    Dim comm As SqlClient.SqlCommand
                    Dim adaptor As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    ' A separate fresh parameter set goes to the command, since one SqlParameter
                    ' cannot sit in two collections.
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' Turning a failed open into an exception routes it to the general catch
                        ' and Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        comm.Parameters.AddRange(result.SQLParameters.ToArray)
                        adaptor.SelectCommand = comm
                        dt.BeginLoadData()
                        adaptor.Fill(dt)
                        dt.EndLoadData()
                        ' Example: 1,200 rows against a MaxRows of 1,000 marks the entry truncated
                        ' and keeps the first 1,000 rows.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = dt
                        'store in cache
                        CacheItemList.Add(result)
                        result.Finalise(lastException, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        result.Finalise(lastException, startTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        result.Finalise(lastException, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adaptor.Dispose()

                    End Try

                    ' Failed results go back unfiltered and are never cached.
                    If Not result.Success Then Return result
                End If
                ' Fires for cached truncated entries too, not only fresh ones.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                ' Callers always get the copy built by ApplyLinq, never the cached entry itself,
                ' so changing the returned table leaves the cache intact.
                Return result.ApplyLinq(SalesOrderLineID)
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Property SalesOrderLineID As Integer?

        Property AssetID As Integer?


        ''' <summary>
        ''' Both parameters are built fresh on each read, with Nothing values passed to
        ''' CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID),
CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID)
}
            End Get
        End Property

        ''' <summary>
        ''' Always holds the two SQL parameters, so the filter branch in ApplyLinq is taken.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal SalesOrderLineID As Integer?, ByVal AssetID As Integer?)
            Me.SalesOrderLineID = SalesOrderLineID
            Me.AssetID = AssetID
        End Sub

        ''' <summary>
        ''' Builds a new CacheItem from this entry with its own DataTable, keeping only rows for the
        ''' given SalesOrderLineID, or all rows when it is Nothing. Properties not listed in the
        ''' initializer, such as MaxRows, QueryTimeout and Parameters, are not copied.
        ''' </summary>
        Public Function ApplyLinq(ByVal SalesOrderLineID As Integer?) As CacheItem

            ' The constructor sets this entry's own line ID, but the initializer then replaces it
            ' with the requested one, which drives the filter.
            Dim clone As New CacheItem(Me.SalesOrderLineID, AssetID) With {
            .SalesOrderLineID = SalesOrderLineID,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' Field(Of Integer?) reads a database null as Nothing. Comparing Nothing gives
                    ' Nothing, which Where treats as False, so rows with no line ID are dropped
                    ' whenever a line is requested. A missing or non-integer column throws and is
                    ' wrapped below.
                    rows = (From row In MasterData.AsEnumerable
                           Where Not clone.SalesOrderLineID.HasValue OrElse row.Field(Of Integer?)(Fields.SALESORDERLINEID) = clone.SalesOrderLineID
                           Select row).ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for SalesOrderLine_AuditTrail", ex)

                End Try
                ' CopyToDataTable throws on an empty sequence, so the empty case is handled
                ' separately.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    clone.MasterData = rows.CopyToDataTable
                Else
                    ' Clone copies only the schema, so an empty match still returns a table with
                    ' the expected columns.
                    clone.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, keeping the result separate from the
                ' cached table.
                clone.MasterData = MasterData.Copy
            End If

            Return clone

        End Function

    End Class

    ''' <summary>
    ''' Column names of the audit trail rows; SALESORDERLINEID is the one ApplyLinq filters on.
    ''' </summary>
    Public Module Fields

        Public AUDITNAME As String = "AUDITNAME"
        Public AUDITTEXT As String = "AUDITTEXT"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public ASSETSERVICEITEMID As String = "ASSETSERVICEITEMID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
        Public ASSETID As String = "ASSETID"
        Public CLIENTID As String = "CLIENTID"
        Public FILEREFID As String = "FILEREFID"
        Public HASFILEREFID As String = "HASFILEREFID"
        Public HASDESTRUCTIONCERTIFICATEID As String = "HASDESTRUCTIONCERTIFICATEID"
        Public DESTRUCTIONCERTIFICATEID As String = "DESTRUCTIONCERTIFICATEID"
        Public HASDROPDOWN As String = "HASDROPDOWN"
        Public SHORTNOTES As String = "SHORTNOTES"
        Public HASNOTES As String = "HASNOTES"
        Public HASSALESORDERLINEFILEID As String = "HASSALESORDERLINEFILEID"
        Public SALESORDERLINEFILEID As String = "SALESORDERLINEFILEID"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public HASDISPATCHORDERID As String = "HASDISPATCHORDERID"
        Public HASSALESORDERID As String = "HASSALESORDERID"
        Public SALESORDERID As String = "SALESORDERID"
        Public HASSERVICECONTRACTID As String = "HASSERVICECONTRACTID"
        Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
        Public HASREVERSEREPAIRCHILDASSETID As String = "HASREVERSEREPAIRCHILDASSETID"
        Public HASREVERSEREPAIRPARENTASSETID As String = "HASREVERSEREPAIRPARENTASSETID"
        Public REVERSEREPAIRCHILDASSETID As String = "REVERSEREPAIRCHILDASSETID"
        Public REVERSEREPAIRPARENTASSETID As String = "REVERSEREPAIRPARENTASSETID"
        Public HASREPATASSETACTIONID As String = "HASREPATASSETACTIONID"
        Public REPATASSETACTIONID As String = "REPATASSETACTIONID"

    End Module

End Namespace
