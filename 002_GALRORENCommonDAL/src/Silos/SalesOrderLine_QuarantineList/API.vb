' Serves the quarantine list for an optional consignment client from an in-process cache and runs
' the stored procedure only when no cached entry can be reused. Get first drops expired entries,
' then scans the rest in order of latest expiry. If none fits, it loads a fresh result and caps it
' at MaxRows. Finally it filters the chosen entry in memory through CacheItem.ApplyLinq. The cache
' list is shared by all calls on one API instance and holds the tables as loaded, while callers
' receive filtered copies.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_QuarantineList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' The parameterless BlockingCollection is backed by a ConcurrentQueue, so TryTake removes the
    ''' oldest entry and Add appends at the end.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_QuarantineList"

    ''' <summary>
    ''' Default indexer: api(id) is True only when exactly one cached entry has that id, so a
    ''' duplicated id reads as False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]( _
        Optional ByVal ConsignmentClientID As System.Nullable(Of Int32) = Nothing _
                                    ) As GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList.CacheItem

        Dim SearchCacheItem As GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList.CacheItem = Nothing
        
        SearchCacheItem = New Silos.SalesOrderLine_QuarantineList.CacheItem(ConsignmentClientID)
        
        SearchCacheItem.ProcName = "usp_GetSalesOrderLine_QuarantineList"
        SearchCacheItem.RootName = "SalesOrderLine_QuarantineList"
        SearchCacheItem.RootDisplayName = "SalesOrderLine_QuarantineList"

        Dim ErrorMessage As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        ' The Finally clears the hourglass on every exit, including the early return after a
        ' failed load and cache hits where it was never shown.
        Try
            ' The upper bound is read once, so each entry present at the start is taken once and
            ' only unexpired ones are put back. Example: three entries, one of them expired, leave
            ' two, and their order is kept.
            For i As Integer = 1 To CacheItemList.Count
                Dim CacheItemToRemove As CacheItem = Nothing
                If CacheItemList.TryTake(CacheItemToRemove) AndAlso CacheItemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(CacheItemToRemove)
            Next

            ' A truncated entry is reused only for a matching client, since rows for another
            ' client may have been cut off. An untruncated entry without a client was not narrowed
            ' by client at the database, so it fits any request, while one with a client must
            ' match.
            For Each LCacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
                If LCacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(LCacheItem.ConsignmentClientID, ConsignmentClientID) Then
                        Continue For
                    End If
                Else
                    If LCacheItem.ConsignmentClientID IsNot Nothing Then
                        If Not GeneralHelpers.ExactMatch(LCacheItem.ConsignmentClientID, ConsignmentClientID) Then
                            Continue For
                        End If
                    End If
                End If
                SearchCacheItem = LCacheItem
                Exit For
            Next

            ' Only an item without MasterData is loaded here; a cache hit skips straight to the
            ' in-memory filtering.
            If SearchCacheItem.MasterData Is Nothing Then

                ' The tick count gives the entry a time-based id, the value CacheExists looks up.
                SearchCacheItem.CacheItemID = DateTime.Now.Ticks

                SearchCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_QuarantineList)
                SearchCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_QuarantineList)
                SearchCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_QuarantineList)

                Dim SQLConnection As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim SQLCmd As SqlCommand
                Dim SQLAdapter As New SqlDataAdapter
                Dim SQLDataTable As New DataTable()
                Dim ExecutionId As Long = DateTime.Now.Ticks

                ' Parameters keeps one generated list and the command gets another, so no
                ' SqlParameter sits in two collections.
                SearchCacheItem.Parameters = SearchCacheItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    ' A failed open becomes an exception, caught below and passed to Finalise like
                    ' any other error.
                    If Not SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(SQLConnection.ConnectionError)
                    End If

                    SQLCmd = New SqlCommand With {
                        .Connection = SQLConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = SearchCacheItem.QueryTimeout,
                        .CommandText = SearchCacheItem.ProcName
                    }

                    SQLCmd.Parameters.AddRange(SearchCacheItem.SQLParameters.ToArray)
                    SQLAdapter.SelectCommand = SQLCmd

                    SQLDataTable.BeginLoadData()
                    SQLAdapter.Fill(SQLDataTable)
                    SQLDataTable.EndLoadData()

                    Dim RowCount = SQLDataTable.Rows.Count
                    ' If MaxRows is Nothing the comparison yields Nothing and no cap applies.
                    ' Example: MaxRows 500 and 650 rows set IsMaxRows and keep the first 500.
                    If RowCount > SearchCacheItem.MaxRows Then
                        SearchCacheItem.IsMaxRows = True
                        SQLDataTable = SQLDataTable.AsEnumerable.Take(SearchCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    SearchCacheItem.MasterData = SQLDataTable
                    ' The table is cached as loaded; callers only see the filtered copy from
                    ' ApplyLinq.
                    CacheItemList.Add(SearchCacheItem)

                    SearchCacheItem.Finalise(ErrorMessage, ExecutionId)

                Catch ex As SqlException
                    SearchCacheItem.Finalise(ErrorMessage, ExecutionId, , , ex)
                Catch ex As Exception
                    SearchCacheItem.Finalise(ErrorMessage, ExecutionId, , ex)
                Finally
                    If SQLConnection IsNot Nothing Then SQLConnection.CloseConn()
                    SQLConnection.Dispose()
                    SQLAdapter.Dispose()
                End Try

                ' On failure the unfiltered search item is returned as it is, carrying whatever
                ' Finalise recorded.
                If Not SearchCacheItem.Success Then
                    Return SearchCacheItem
                End If

            End If

            If SearchCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(SearchCacheItem)

            End If

            ' ApplyLinq returns a new item with new tables, so changes made by the caller do not
            ' reach the cached entry.
            Return SearchCacheItem.ApplyLinq(ConsignmentClientID)

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class

End Namespace
