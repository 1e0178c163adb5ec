' Serves the asset pre-check-in item list for a consignment client through an in-memory cache in
' front of one stored procedure. Get first purges expired entries from the shared
' BlockingCollection. It then looks for a live entry with the same ConsignmentClientID. Only when
' none is found does it open a connection with the constructor's credentials, run the procedure,
' cap the rows at the configured maximum and store the new entry. Every outcome goes through
' CacheItem.Finalise, and the APSV hourglass and truncation hooks bracket the work.
#Region " Imports "

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

#End Region

Namespace Silos.AssetPreCheckInItem_List

#Region " API "

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Cache shared by every Get call on this object; Get both removes expired entries from it
        ''' and adds new ones.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached entry has this id. An absent id gives False, and so
        ''' would two entries created in the same tick, since CacheItemID comes from
        ''' DateTime.Now.Ticks.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "AssetPreCheckInItem_List"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly queried result for the client filter; Nothing is a valid
        ''' filter and is matched and passed on like any other value.
        ''' </summary>
        Public Function [Get](Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(ConsignmentClientID)
            result.ProcName = "usp_GetAssetPreCheckInItem_List"
            result.RootName = "AssetPreCheckInItem_List"
            result.RootDisplayName = "AssetPreCheckInItem_List"
            Dim userName As String = Nothing
            ' Stamped before any cache or database work, so a cache hit also counts as activity.
            APSV.LastActivityDateTime = DateTime.Now
            Try
                Dim itemCount As Integer = CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                ' Rotates through the entries once: the count is captured first, and each entry is
                ' taken and put back only if it has not expired. With 5 entries of which 2 have
                ' expired, five takes and three adds leave 3. BlockingCollection defaults to a
                ' ConcurrentQueue, so re-added entries go to the back and, absent other threads,
                ' are not taken again in the same pass.
                For i As Integer = 1 To itemCount
                    If Not CacheItemList.TryTake(takenItem) Then Exit For
                    If takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
                Next

                ' Newest expiry first, so the longest-lived matching entry wins. Both branches
                ' match on ConsignmentClientID alone, whether or not the cached rows were
                ' truncated.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
                            result = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
                            result = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' A hit replaces result with the cached entry, whose MasterData was set before it
                ' was stored, so only a miss reaches the database.
                If result.MasterData Is Nothing Then
                    ' Tick-based id, the value CacheExists looks up.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_List)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_List)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_List)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' Parameters and the command each get their own list, because SQLParameters
                    ' builds new SqlParameter objects on each read.
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception carrying the connection's error text,
                        ' so it is finalised by the general catch below.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        ' With MaxRows 500 and 620 rows returned, the first 500 are kept and
                        ' IsMaxRows is set. If MaxRows has no value, the comparison yields
                        ' Nothing, which If treats as False, so no rows are dropped.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' Added only after a successful fill and before Finalise; the failure
                        ' paths never add.
                        CacheItemList.Add(result)
                        result.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' SQL errors and other errors go into different Finalise argument
                        ' positions.
                        result.Finalise(userName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(userName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released before returning.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed query returns here without raising the truncation hook.
                    If Not result.Success Then Return result
                End If

                ' Raised for capped rows whether they came from the cache or a fresh query.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result
            Finally
                ' Always invoked, including on cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

#End Region
End Namespace
