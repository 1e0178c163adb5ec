' Serves ConsignmentClient_RepatAssetDecisionInProgress rows from an in-memory cache and runs the
' stored procedure only when no live entry matches the requested ClientID. Get first drops entries
' whose ExpiryDateTime has passed, then searches the rest. On a miss it opens a connection, fills
' a DataTable, caps it at the configured MaxRows and adds the new CacheItem to CacheItemList.
' CacheExists finds entries by the tick-based CacheItemID that Get assigns. The busy-indicator and
' max-rows callbacks go through APSV delegates, which may be Nothing.
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ConsignmentClient_RepatAssetDecisionInProgress

Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ConsignmentClient_RepatAssetDecisionInProgress"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the id, so a missing id and a duplicated id
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get](Optional ByVal ClientID As System.Nullable(Of Integer) = Nothing) As CacheItem

        Dim newCacheItem As New CacheItem(ClientID)
        newCacheItem.ProcName = "usp_GetConsignmentClient_RepatAssetDecisionInProgress"
        newCacheItem.RootName = "ConsignmentClient_RepatAssetDecisionInProgress"
        newCacheItem.RootDisplayName = "ConsignmentClient_RepatAssetDecisionInProgress"
        Dim bailOutMsg As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Expire cached items that have "expired"
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' The loop runs once for each entry counted at the start. Each pass removes one
                ' entry and re-adds it only if its ExpiryDateTime is still ahead, so of three
                ' entries with one expired, two remain.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            ' Latest-expiring entries are checked first, so when several entries match the same
            ' ClientID the most recently cached one is returned. Capped and uncapped entries are
            ' matched the same way.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If ExactMatch(cachedItem.ClientID, ClientID) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                Else
                    If ExactMatch(cachedItem.ClientID, ClientID) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                End If
            Next

            ' MasterData is Nothing only on the fresh item built above, so reaching this branch
            ' means nothing in the cache matched.
            If newCacheItem.MasterData Is Nothing Then

                newCacheItem.CacheItemID = DateTime.Now.Ticks
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConsignmentClient_RepatAssetDecisionInProgress)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConsignmentClient_RepatAssetDecisionInProgress)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConsignmentClient_RepatAssetDecisionInProgress)

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim resultTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks


                ' Parameters records what will be sent before the query runs, so even a failed
                ' item reports it.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
                    cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    resultTable.BeginLoadData()
                    da.Fill(resultTable)
                    resultTable.EndLoadData()
                    Dim RowCount As Integer = resultTable.Rows.Count
                    ' If MaxRows is Nothing the comparison gives Nothing and the cap is skipped.
                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
                    ' 500 rows are kept.
                    If RowCount > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
                    End If
                    newCacheItem.MasterData = resultTable

                    ' Only a fill that raised no exception reaches this Add, so failed queries are
                    ' not cached.
                    CacheItemList.Add(newCacheItem)
                    newCacheItem.Finalise(bailOutMsg, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlClient.SqlException
                    newCacheItem.Finalise(bailOutMsg, startTicks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    newCacheItem.Finalise(bailOutMsg, startTicks, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch returns here without the max-rows callback; the outer Finally
                ' still hides the hourglass.
                If newCacheItem.Success = False Then
                    Return newCacheItem
                End If

            End If

            ' Honor "MaxRows" for data being sent back to the caller
            If newCacheItem.IsMaxRows Then
                ' Fires for cache hits as well as new fetches whenever the returned entry was
                ' capped.
                APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If

            Return newCacheItem

        Finally
            ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
