' Serves rows from the usp_GetAssetType_ForeignAssetDecisionInProgress procedure through an
' in-memory cache held by each API instance. Get first drops expired entries, then reuses a live
' entry with an exactly matching ClientID. Only when none matches does it open a connection, run
' the procedure and cap the rows at MaxRows. It then adds the new entry to the cache and records
' the outcome through Finalise. Host callbacks on the shared APSV helper show and hide an
' hourglass and handle capped results.
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace Silos.AssetType_ForeignAssetDecisionInProgress

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Thread-safe collection of cached entries; the purge in Get removes items and re-adds the
        ''' live ones.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "AssetType_ForeignAssetDecisionInProgress"

        ''' <summary>
        ''' Default property, so api(id) is True only when exactly one cached item has that
        ''' CacheItemID; two items stamped with the same tick give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id
                       ).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

            ' Starts as an empty item; if no cached match replaces it, its MasterData is still
            ' unset and the query below runs.
            Dim cm As New CacheItem(ClientID)

            cm.ProcName = "usp_GetAssetType_ForeignAssetDecisionInProgress"
            cm.RootName = "AssetType_ForeignAssetDecisionInProgress"
            cm.RootDisplayName = "AssetType_ForeignAssetDecisionInProgress"

            Dim error_resp As String = Nothing

            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' The count is read once so each item present at the start is taken at most once,
                ' even though live items are put back; the loop stops early if the collection
                ' empties.
                Dim pendingCount As Integer = CacheItemList.Count
                For i As Integer = 1 To pendingCount
                    Dim taken As CacheItem = Nothing
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    ' Items expiring now or earlier are not re-added, which drops them from the
                    ' cache.
                    If taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Latest expiry first, so the freshest matching entry wins; both IsMaxRows
                ' branches apply the same exact ClientID test.
                For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            cm = item
                            Exit For
                        End If
                    Else
                        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            cm = item
                            Exit For
                        End If
                    End If

                Next

                If cm.MasterData Is Nothing Then

                    ' Tick count of the load time serves as the item's identifier, which
                    ' CacheExists looks up.
                    cm.CacheItemID = Date.Now.Ticks

                    cm.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetType_ForeignAssetDecisionInProgress)
                    cm.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetType_ForeignAssetDecisionInProgress)
                    cm.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetType_ForeignAssetDecisionInProgress)

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTime As Long = Date.Now.Ticks

                    ' Parameters gets its own list, separate from the fresh parameters added to
                    ' the command, so the two lists never share parameter objects.
                    cm.Parameters = cm.SQLParameters

                    Try

                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                        ' A failed open is thrown here and handled by the general Exception catch,
                        ' which passes it to Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlClient.SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = cm.QueryTimeout
                        cmd.CommandText = cm.ProcName

                        cmd.Parameters.AddRange(cm.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        'We can use BeginLoadData / EndLoadData to improve performance on large datasets

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim actualRows As Integer = dt.Rows.Count

                        ' For example, MaxRows 500 and 620 returned rows flag the item and keep
                        ' the first 500. With MaxRows 0, Take yields nothing, CopyToDataTable
                        ' throws, and the general catch handles it.
                        If actualRows > cm.MaxRows Then
                            cm.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cm.MaxRows).CopyToDataTable
                        End If

                        cm.MasterData = dt

                        ' Added only after a successful fill, so failed loads are not cached.
                        CacheItemList.Add(cm)

                        cm.Finalise(error_resp, startTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go to Finalise in a different argument slot from other
                        ' exceptions.
                        cm.Finalise(error_resp, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cm.Finalise(error_resp, startTime, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns here without raising the max-rows handler.
                    If Not cm.Success Then Return cm

                End If

                ' Also runs for cached hits, so a capped result raises the handler each time it is
                ' served.
                If cm.IsMaxRows Then
                    GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cm)
                End If

                Return cm

            Finally

                ' Runs on every exit, including cache hits where the hourglass was never shown.
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
