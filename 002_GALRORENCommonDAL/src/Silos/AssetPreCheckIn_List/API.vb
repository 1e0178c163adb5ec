' Fetches AssetPreCheckIn_List data filtered by ConsignmentClientID through
' usp_GetAssetPreCheckIn_List and caches results in memory. It follows the same steps as the
' AssetPreCheckIn Get: prune expired entries, reuse the latest-expiring matching entry, or else
' query, cap the rows and cache the result. This class has no save or delete; CacheExpiry clears
' APSV.DataLayer.AssetPreCheckIn_List after AssetPreCheckIn saves and deletes.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.AssetPreCheckIn_List

    ''' <summary>
    ''' API For AssetPreCheckIn_List
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Credentials passed to OpenConn for each uncached Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Cache of filled results matched by ConsignmentClientID; Get both prunes it and adds to
        ''' it.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetPreCheckIn_List"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item has this ID; none or several give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached or freshly queried item for the given ConsignmentClientID, Nothing
        ''' included. Query failures are recorded by Finalise and returned, not thrown.
        ''' </summary>
        Public Function [Get](Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
            Dim p As New CacheItem(ConsignmentClientID)
            p.ProcName = "usp_GetAssetPreCheckIn_List"
            p.RootName = "AssetPreCheckIn_List"
            p.RootDisplayName = "AssetPreCheckIn_List"
            Dim errorLogID As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now()

            Try
                'Remove expired items first
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once. Without concurrent changes, each current item
                    ' is taken once from the front of the default queue and re-added at the back
                    ' only if unexpired. Example: three items, one expired, gives three takes and
                    ' two re-adds.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Check for existing item in cache
                For Each item In (From item2 In CacheItemList Order By item2.ExpiryDateTime Descending)
                    ' The latest-expiring match wins. Both branches reuse an item only when
                    ' ExactMatch holds for its ConsignmentClientID.
                    If item.IsMaxRows Then
                        'Objects are interchangeable under these circumstances
                        If Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                            Continue For
                        End If
                        p = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                            p = item
                            Exit For
                        End If
                    End If
                Next

                ' No cache hit: a new tick-based ID is assigned and fill settings are read from
                ' APSV.DataLayer for this procedure before querying.
                If p.MasterData Is Nothing Then
                    p.CacheItemID = DateTime.Now.Ticks
                    p.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckIn_List)
                    p.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckIn_List)
                    p.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckIn_List)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTicks As Long = DateTime.Now.Ticks

                    p.Parameters = p.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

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
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count
                        ' Example: a cap of 200 with 250 rows returned keeps the first 200 and
                        ' sets IsMaxRows.
                        If rowCount > p.MaxRows Then
                            p.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(p.MaxRows).CopyToDataTable
                        End If

                        p.MasterData = dt
                        ' Added only after a successful fill, so failures are not cached.
                        CacheItemList.Add(p)

                        p.Finalise(errorLogID, startTicks)

                    Catch ex As SqlException
                        p.Finalise(errorLogID, startTicks, , , ex)
                    Catch ex As Exception
                        p.Finalise(errorLogID, startTicks, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' Failures return here, skipping the max-rows callback.
                    If Not p.Success Then
                        Return p
                    End If
                End If

                ' Raised for cached truncated items as well as fresh ones.
                If p.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(p)
                End If

                Return p

            Finally
                ' Runs on every exit, cache hits included.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
