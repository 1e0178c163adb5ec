' Runs a stored procedure that returns handling-unit label rows for a stock location, and keeps
' each result in an in-memory cache keyed by StockLocationID. Get first drops expired entries from
' the shared CacheItemList. It then reuses a matching entry and opens a connection only on a miss,
' where it fills a DataTable and adds the new item to the list. Results with more rows than the
' configured limit are cut down and flagged, so that the IsMaxRows handler can react.
' HideDALHourGlass runs in the outer Finally on every return path, cache hits included.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.StockLocation_HandlingUnitLabel
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "StockLocation_HandlingUnitLabel"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id; two items sharing an id give
                ' False. Ids are the tick count at fetch time.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional StockLocationID As Integer? = Nothing) As CacheItem
            Dim result = New CacheItem(StockLocationID) _
            With {
                .ProcName = "usp_GetStockLocation_HandlingUnitLabel",
                .RootName = "StockLocation_HandlingUnitLabel",
                .RootDisplayName = "StockLocation_HandlingUnitLabel"
            }
            Dim error_text As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'Housekeeping: make sure all old cache has been cleared down
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The loop count is fixed on entry, so each item present at the start is taken
                    ' once and re-added only if it has not yet expired. For example, three items
                    ' with one expired give three takes and two re-adds.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                'add retrieval of correct item from cache
                For Each match In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' With a single filter, truncated and complete entries are reused under the
                    ' same rule, which is that ExactMatch must accept the requested
                    ' StockLocationID.
                    If match.IsMaxRows Then
                        If Not match.StockLocationID.ExactMatch(StockLocationID) Then
                            Continue For
                        End If
                        result = match
                        Exit For
                    End If
                    If match.StockLocationID.ExactMatch(StockLocationID) Then
                        result = match
                        Exit For
                    End If

                Next
                ' On a cache hit, result was replaced by a stored item whose MasterData is already
                ' set, so the database is skipped.
                If result.MasterData Is Nothing Then
                    'MasterData hasn't been populated, we are retrieving from DB
                    result.CacheItemID = Date.Now.Ticks
                    ' The timeout, expiry minutes and row limit are read per procedure from the
                    ' data layer on each miss.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnitLabel)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnitLabel)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnitLabel)
                    Dim conn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim sw = Date.Now.Ticks
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' For example, if MaxRows is 500 and 620 rows come back, IsMaxRows is set
                        ' and only the first 500 rows are kept.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' The item joins the cache only after the fill and any truncation have
                        ' succeeded, so a failed query leaves no entry behind.
                        CacheItemList.Add(result)
                        result.Finalise(error_text, sw, , , , )
                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other exceptions go to different argument positions of
                        ' Finalise, which lets it report them separately.
                        result.Finalise(error_text, sw, , , ex, )
                    Catch ex As Exception
                        result.Finalise(error_text, sw, , ex, , )
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed fetch returns at once, without calling the max-rows handler.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
    Public Class CacheExpiry


    End Class
End Namespace
