' Reads, saves and deletes AssetPreCheckIn records through stored procedures, and keeps Get
' results in an in-memory cache. Get first prunes expired cache entries and returns the
' latest-expiring entry whose AssetPreCheckInID matches. Otherwise it runs usp_GetAssetPreCheckIn,
' caps the rows at the configured maximum and caches the result. Save and Delete run their
' procedures directly, then call CacheExpiry whether or not they succeeded, so the cached lists
' reached through APSV.DataLayer are emptied and the next Get queries again. Every call stamps
' APSV.LastActivityDateTime, reports its outcome through Finalise on the result object and ends by
' invoking the shared hide-hourglass callback.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.AssetPreCheckIn

    ''' <summary>
    ''' API For AssetPreCheckIn
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Server, database, user name and password passed to OpenConn by every Get, Save and
        ''' Delete call; set once by the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds successful Get results, and Get both searches and prunes it. TryTake and Add on
        ''' this thread-safe collection are how Get removes expired entries. CacheExpiry's Clear
        ''' calls empty the lists reached through APSV.DataLayer.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetPreCheckIn"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item carries this ID; no match and two or more matches
        ''' both give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached or freshly queried item for the given ID, with Nothing passed through
        ''' as the key as well. Query failures are recorded by Finalise and returned rather than
        ''' thrown, so callers must check Success.
        ''' </summary>
        Public Function [Get](Optional AssetPreCheckInID As Integer? = Nothing) As CacheItem
            ' Starts as an empty item. It is replaced by a cache hit below, and if its MasterData
            ' is still Nothing, the database query runs.
            Dim p As New CacheItem(AssetPreCheckInID)
            p.ProcName = "usp_GetAssetPreCheckIn"
            p.RootName = "AssetPreCheckIn"
            p.RootDisplayName = "AssetPreCheckIn"
            Dim errorLogID As String = Nothing

            ' Shared activity timestamp, updated on every call whether or not the cache is hit.
            APSV.LastActivityDateTime = DateTime.Now()

            Try
                'Remove expired items first
                If CacheItemList.Any(Function(item2) item2.ExpiryDateTime <= Date.Now) Then
                    ' BlockingCollection cannot remove one chosen item, so the whole collection is
                    ' drained and only unexpired items are re-added. Example: entries expiring at
                    ' 10:00 and 10:30, checked at 10:15, leave only the 10:30 entry.
                    Dim keepItems As New List(Of CacheItem)
                    Dim takenItem As CacheItem = Nothing
                    While CacheItemList.TryTake(takenItem)
                        If takenItem.ExpiryDateTime > Date.Now Then
                            keepItems.Add(takenItem)
                        End If
                    End While
                    For Each item In keepItems
                        CacheItemList.Add(item)
                    Next
                End If

                'Check for existing item in cache
                For Each item In (From item2 In CacheItemList Order By item2.ExpiryDateTime Descending)
                    ' Candidates are visited in descending ExpiryDateTime order, so the match with
                    ' the latest expiry is used. Both branches reuse an item only when ExactMatch
                    ' holds between its AssetPreCheckInID and the requested one.
                    If item.IsMaxRows Then
                        'Objects are interchangeable under these circumstances
                        If Not GeneralHelpers.ExactMatch(item.AssetPreCheckInID, AssetPreCheckInID) Then
                            Continue For
                        End If
                        p = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.AssetPreCheckInID, AssetPreCheckInID) Then
                            p = item
                            Exit For
                        End If
                    End If
                Next

                ' Nothing here means no cache hit. A reused item already has data and goes
                ' straight to the max-rows check.
                If p.MasterData Is Nothing Then
                    ' The fill-time tick count becomes the ID that CacheExists looks up.
                    p.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap are looked up per procedure from
                    ' APSV.DataLayer before querying.
                    p.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetAssetPreCheckIn)
                    p.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetAssetPreCheckIn)
                    p.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetAssetPreCheckIn)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    ' Start time handed to Finalise on success and on failure alike.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list
                    ' stored here is separate from the objects added to the command below.
                    p.Parameters = p.SQLParameters

                    Try
                        ' Shown only on the fetch path; the outer Finally hides it on every exit,
                        ' cache hits included.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so it reaches the generic
                        ' catch and is recorded by Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = p.QueryTimeout,
                            .CommandText = p.ProcName
                        }
                        cmd.Parameters.AddRange(p.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count
                        ' Rows beyond the cap are dropped and the item is flagged. Example:
                        ' MaxRows 500 and 620 rows returned gives IsMaxRows True and a 500-row
                        ' table; exactly 500 rows is not flagged.
                        If rowCount > p.MaxRows Then
                            p.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(p.MaxRows).CopyToDataTable
                        End If

                        p.MasterData = dt
                        ' Only a completed fill reaches this Add, so a failed query is never
                        ' cached and the next Get retries.
                        CacheItemList.Add(p)

                        p.Finalise(errorLogID, startTicks)

                    Catch ex As SqlException
                        ' SqlException goes in the fifth Finalise argument and other exceptions in
                        ' the fourth, so the two kinds arrive in different positions.
                        p.Finalise(errorLogID, startTicks, , , ex)
                    Catch ex As Exception
                        p.Finalise(errorLogID, startTicks, , ex)
                    Finally
                        ' Runs whether the fill succeeded or failed, closing and disposing the
                        ' connection and the adapter.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch returns here and skips the max-rows callback; the outer
                    ' Finally still hides the hourglass.
                    If Not p.Success Then
                        Return p
                    End If
                End If

                ' Raised for both fresh and cached truncated items, so callers hear about partial
                ' data every time they receive it.
                If p.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(p)
                End If

                Return p

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Saves one record through usp_SaveAssetPreCheckIn. Returns a ProcResult whose ReturnValue
        ''' is the AssetPreCheckInID the procedure sends back; failures are recorded through
        ''' Finalise, not thrown.
        ''' </summary>
        Public Function Save(AssetPreCheckInID As Integer?,
                              ReturnReasonID As Integer?,
                              TrackingCode As String,
                              ConsignmentClientID As Integer?) As ProcResult
            Dim params As New List(Of SqlParameter)
            Dim procResult As ProcResult
            Dim errorLogID As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now()

            Try
                ' InputOutput, so the procedure can write the record's ID back into this
                ' parameter.
                params.Add(ParameterHelper.CreateParameter("AssetPreCheckInID", SqlDbType.Int, ParameterDirection.InputOutput, AssetPreCheckInID))
                params.Add(ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID))
                params.Add(ParameterHelper.CreateParameter("TrackingCode", SqlDbType.VarChar, ParameterDirection.Input, TrackingCode))
                params.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

                procResult = New ProcResult With {
                    .ProcName = "usp_SaveAssetPreCheckIn",
                    .RootName = "AssetPreCheckIn",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand

                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveAssetPreCheckIn),
                        .CommandText = procResult.ProcName
                    }
                    cmd.Parameters.AddRange(params.ToArray)

                    cmd.ExecuteNonQuery()

                    ' A DBNull output is treated as a failure and routed through the generic catch
                    ' to Finalise. Otherwise the value becomes ReturnValue.
                    If cmd.Parameters("@AssetPreCheckInID").Value Is DBNull.Value Then
                        Throw New Exception($"No value was returned for AssetPreCheckInID")
                    Else
                        procResult.ReturnValue = CType(cmd.Parameters("@AssetPreCheckInID").Value, Integer?)
                    End If

                    'Should we cache this object?
                    If Not APSV.IsWeb Then
                        ' Runs only outside web mode and only after the procedure succeeded. The
                        ' numeric argument is fixed for this operation and differs from the one
                        ' Delete passes.
                        APSV.DataLayer.DBWebCacheExpiry.Save(21982)
                    End If

                    procResult.Finalise(errorLogID, startTicks)

                Catch ex As SqlException
                    procResult.Finalise(errorLogID, startTicks, , , ex)
                Catch ex As Exception
                    procResult.Finalise(errorLogID, startTicks, , ex)
                Finally
                    ' Cache clearing runs even when the save failed, so every Save attempt makes
                    ' later Get calls query the database again.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one record through usp_DeleteAssetPreCheckIn. Follows the same steps as Save,
        ''' but passes the ID as input only and sets no ReturnValue.
        ''' </summary>
        Public Function Delete(AssetPreCheckInID As Integer?) As ProcResult
            Dim params As New List(Of SqlParameter)
            Dim procResult As ProcResult
            Dim errorLogID As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now()

            Try
                params.Add(ParameterHelper.CreateParameter("AssetPreCheckInID", SqlDbType.Int, ParameterDirection.Input, AssetPreCheckInID))

                procResult = New ProcResult With {
                    .ProcName = "usp_DeleteAssetPreCheckIn",
                    .RootName = "AssetPreCheckIn",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.DELETE
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand

                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteAssetPreCheckIn),
                        .CommandText = procResult.ProcName
                    }
                    cmd.Parameters.AddRange(params.ToArray)
                    cmd.ExecuteNonQuery()

                    'Should we cache this object?
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(21978)
                    End If

                    procResult.Finalise(errorLogID, startTicks)

                Catch ex As SqlException
                    procResult.Finalise(errorLogID, startTicks, , , ex)
                Catch ex As Exception
                    procResult.Finalise(errorLogID, startTicks, , ex)
                Finally
                    ' As in Save, related caches are cleared whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
