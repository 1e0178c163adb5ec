' Reads the scheduled job task list through a per-instance cache of stored-procedure results. Get
' first drops expired entries, then looks for a cached item it can reuse. On a miss it runs the
' procedure, truncates the rows to the configured maximum and caches the result. The found or
' fetched item then goes through ApplyLinq, which returns a new item holding only the rows for the
' requested SchedulerID. A failed fetch is returned unfiltered.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBScheduleJob_TaskList
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBScheduleJob_TaskList"

    <Runtime.CompilerServices.IndexerName("CacheExists")>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional SchedulerID As Integer? = Nothing) As CacheItem

        Dim cacheItem As New CacheItem(SchedulerID)
        With cacheItem
            .ProcName = "usp_System_GetDBScheduleJob_TaskList"
            .RootName = "DBScheduleJob_TaskList"
            .RootDisplayName = "DBScheduleJob_TaskList"
        End With

        Dim message As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try

            ' Rotates the queue once: BlockingCollection defaults to a FIFO queue, so each entry
            ' is taken once and only unexpired ones are re-added. With 3 entries and one expired,
            ' 2 remain.
            For i As Integer = 1 To Me.CacheItemList.Count
                Dim item As CacheItem = Nothing
                If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
            Next
            ' Latest expiry first, so the freshest usable entry wins.
            For Each _cacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated result holds only the first MaxRows rows of its query, so it is
                ' reused only when ExactMatch pairs its SchedulerID with the requested one.
                If _cacheItem.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(_cacheItem.SchedulerID, SchedulerID) Then
                        cacheItem = _cacheItem
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                ' An entry fetched with no SchedulerID holds every scheduler's rows and can serve
                ' any request, because ApplyLinq filters in memory; a request for 5 then keeps
                ' only rows whose SCHEDULERID is 5.
                If _cacheItem.SchedulerID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(_cacheItem.SchedulerID, SchedulerID) Then

                    cacheItem = _cacheItem
                    Exit For

                End If
            Next

            ' Still no data means nothing was reusable, so the procedure is run; the tick-based
            ' CacheItemID is the key the CacheExists indexer checks.
            If cacheItem.MasterData Is Nothing Then

                cacheItem.CacheItemID = Date.Now.Ticks

                cacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob_TaskList)

                cacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob_TaskList)

                cacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob_TaskList)

                Dim Connection As New Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim sqlDAdaptor As New SqlClient.SqlDataAdapter
                Dim sqlDt As New DataTable
                Dim processStopWatchStart As Long = Date.Now.Ticks
                ' SQLParameters builds new parameter objects on every read, so those recorded here
                ' are distinct from the ones added to the command below.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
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
                    ' E.g. MaxRows 500 with 620 rows returned: the first 500 are kept and
                    ' IsMaxRows is set.
                    If RowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        sqlDt = (From row In sqlDt.AsEnumerable Take cacheItem.MaxRows).CopyToDataTable
                    End If

                    cacheItem.MasterData = sqlDt
                    ' Only a successful fill reaches this point, so a failed query leaves nothing
                    ' cached.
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

                ' A failed fetch is returned as is, with no max-rows callback and no filtering.
                If cacheItem.Success = False Then
                    Return cacheItem
                End If

            End If

            If cacheItem.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Returns a new item whose table is copied, cloned or rebuilt from the filtered rows,
            ' so the cached DataTable itself is not handed out.
            Return cacheItem.ApplyLinq(SchedulerID)

        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
