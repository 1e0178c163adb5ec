' Reads scheduler definitions, optionally by name, through a per-instance cache of
' stored-procedure results. Get drops expired entries and reuses the freshest item cached under
' the same name. Otherwise it runs the procedure, truncates the rows to the configured limit and
' caches the result. The item returned is the cached instance itself, with no in-memory filtering,
' so callers share its MasterData with later cache hits.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBScheduler
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBScheduler"

    <Runtime.CompilerServices.IndexerName("CacheExists")>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries this ID; no match and duplicates
            ' both give False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional SchedulerName As String = Nothing) As CacheItem

        Dim cacheItem As New CacheItem(SchedulerName)
        With cacheItem
            .ProcName = "usp_System_GetDBScheduler"
            .RootName = "DBScheduler"
            .RootDisplayName = "DBScheduler"
        End With

        Dim message As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try

            ' Each entry is taken once from the front of the default FIFO queue and re-added at
            ' the back only if still unexpired, which leaves just the live entries in their
            ' original order.
            For i As Integer = 1 To Me.CacheItemList.Count
                Dim item As CacheItem = Nothing
                If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
            Next
            ' Freshest expiry first, so when several entries match, the newest one is chosen.
            For Each _cacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated entry is reused only for a name that ExactMatch pairs with its own.
                If _cacheItem.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(_cacheItem.SchedulerName, SchedulerName) Then
                        cacheItem = _cacheItem
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                ' Plain VB string equality, under which Nothing equals an empty string, so an
                ' entry cached for no name also serves a request for "". A nameless entry does not
                ' serve requests for a named scheduler.
                If _cacheItem.SchedulerName = SchedulerName Then

                    cacheItem = _cacheItem
                    Exit For

                End If
            Next

            ' Still no data means no entry matched, so the procedure is run; the tick-based
            ' CacheItemID is the key the CacheExists indexer checks.
            If cacheItem.MasterData Is Nothing Then

                cacheItem.CacheItemID = Date.Now.Ticks

                cacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduler)

                cacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduler)

                cacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduler)

                Dim Connection As New Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim sqlDAdaptor As New SqlClient.SqlDataAdapter
                Dim sqlDt As New DataTable
                Dim processStopWatchStart As Long = Date.Now.Ticks
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    ' Shown only on a cache miss; the outer Finally hides it on every path.
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    If Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(Connection.ConnectionError)
                    End If

                    sqlCommand = New SqlClient.SqlCommand With {.Connection = Connection.Conn,
                                                                .CommandType = CommandType.StoredProcedure,
                                                                .CommandTimeout = cacheItem.QueryTimeout,
                                                                .CommandText = cacheItem.ProcName}
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlDAdaptor.SelectCommand = sqlCommand
                    sqlDt.BeginLoadData()
                    sqlDAdaptor.Fill(sqlDt)
                    sqlDt.EndLoadData()

                    Dim RowCount = sqlDt.Rows.Count
                    ' E.g. MaxRows 200 with 250 rows: the first 200 are kept and the item is
                    ' flagged, which also limits its later reuse.
                    If RowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        sqlDt = (From row In sqlDt.AsEnumerable Take cacheItem.MaxRows).CopyToDataTable
                    End If

                    cacheItem.MasterData = sqlDt
                    ' Reached only after a successful fill, so failed queries are never cached.
                    Me.CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(message, processStopWatchStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    cacheItem.Finalise(message, processStopWatchStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(message, processStopWatchStart, Nothing, ex, Nothing, False)
                Finally
                    If Connection IsNot Nothing Then
                        Connection.CloseConn()
                    End If
                    Connection.Dispose()
                    sqlDAdaptor.Dispose()
                End Try

                ' Failures return early and skip the max-rows callback.
                If cacheItem.Success = False Then
                    Return cacheItem
                End If

            End If

            If cacheItem.IsMaxRows Then
                ' Invoked for freshly fetched and cached truncated items alike, and only when a
                ' handler is assigned.
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            Return cacheItem

        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
