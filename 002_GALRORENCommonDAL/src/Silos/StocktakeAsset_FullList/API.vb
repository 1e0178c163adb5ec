' Serves the stocktake asset full list and keeps each stored procedure result in an in-memory
' cache for reuse by later calls with a compatible key. Get first drops expired entries, then
' scans the remaining entries in order of latest expiry, looking for one whose key covers the
' request. On a miss it runs usp_GetStocktakeAsset_FullList, cuts the table to the configured row
' limit and adds the entry. A successful call returns a filtered copy made by ApplyLinq rather
' than the cached entry itself, and APSV callbacks report activity, the busy indicator and
' row-limit hits.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace Silos.StocktakeAsset_FullList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' BlockingCollection allows concurrent TryTake and Add from several threads; with its
        ''' default queue backing, items come out in the order they went in.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "StocktakeAsset_FullList"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True only when exactly one entry has the ID, so two entries sharing an
                ' ID also give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get](Optional ByVal IsCurrentUser As Boolean = False, Optional ByVal IsRecent As Boolean = False, Optional ByVal StocktakeStockLocationID As Integer? = Nothing, Optional ByVal StocktakeID As Integer? = Nothing, Optional ByVal StocktakeItemStatusID As Integer? = Nothing, Optional ByVal StocktakeStockLocationName As String = Nothing) As CacheItem

            ' The new item starts with the request's six key values and keeps them if no cached
            ' entry matches; its MasterData stays Nothing in that case.
            Dim currentCacheItem As New CacheItem(IsCurrentUser, IsRecent, StocktakeStockLocationID, StocktakeID, StocktakeItemStatusID, StocktakeStockLocationName) With {
                .ProcName = "usp_GetStocktakeAsset_FullList",
                .RootName = "StocktakeAsset_FullList",
                .RootDisplayName = "StocktakeAsset_FullList"
            }

            Dim activity As String
            activity = Nothing

            APSV.LastActivityDateTime = Now

            Try

                ' The loop runs for the Count taken at the start, taking each entry once and
                ' adding it back at the tail only if it has not expired. For example, with 3
                ' entries where one has expired, 2 remain afterwards.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
                Next

                ' Entries are checked in order of latest expiry, so when several entries match,
                ' the one that will stay valid longest wins.
                For Each item In CacheItemList.OrderByDescending(Function(cacheEntry As CacheItem) cacheEntry.ExpiryDateTime)
                    ' A truncated entry may lack rows that a broader request needs. It is
                    ' therefore reused only when all six key values match exactly.
                    If item.IsMaxRows = True Then
                        If Not GeneralHelpers.ExactMatch(item.IsCurrentUser, IsCurrentUser) OrElse Not GeneralHelpers.ExactMatch(item.IsRecent, IsRecent) OrElse Not GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) OrElse Not GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) OrElse Not GeneralHelpers.ExactMatch(item.StocktakeItemStatusID, StocktakeItemStatusID) OrElse Not GeneralHelpers.ExactMatch(item.StocktakeStockLocationName, StocktakeStockLocationName) Then Continue For
                        currentCacheItem = item
                        Exit For
                    ElseIf item.IsCurrentUser = IsCurrentUser AndAlso item.IsRecent = IsRecent AndAlso (Not item.StocktakeStockLocationID.HasValue OrElse GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID)) AndAlso GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) AndAlso (Not item.StocktakeItemStatusID.HasValue OrElse GeneralHelpers.ExactMatch(item.StocktakeItemStatusID, StocktakeItemStatusID)) AndAlso (item.StocktakeStockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(item.StocktakeStockLocationName, StocktakeStockLocationName)) Then
                        currentCacheItem = item
                        Exit For
                    End If
                Next

                ' MasterData is Nothing only for the item built from the request, which means no
                ' cached entry was chosen.
                If currentCacheItem.MasterData Is Nothing Then

                    ' Clock ticks serve as the entry ID, which is what CacheExists looks up.
                    currentCacheItem.CacheItemID = DateTime.Now.Ticks
                    currentCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeAsset_FullList)
                    currentCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeAsset_FullList)
                    currentCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeAsset_FullList)

                    Dim currentConnection As New Connection
                    Dim currentSQLCommand As SqlClient.SqlCommand
                    Dim currentSQLAdapter As New SqlClient.SqlDataAdapter
                    Dim currentDataTable As New DataTable()
                    Dim currentTimeRef As Long

                    currentTimeRef = DateTime.Now.Ticks

                    currentCacheItem.Parameters = currentCacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed connection is raised as a general Exception carrying the
                        ' connection's error text. It is handled by the second Catch, not the
                        ' SqlException one.
                        If Not currentConnection.OpenConn(
                            _appDbCredentials.Server,
                            _appDbCredentials.Database,
                            _appDbCredentials.UserName,
                            _appDbCredentials.Password) Then
                            Throw New Exception(currentConnection.ConnectionError)
                        End If

                        currentSQLCommand = New SqlClient.SqlCommand With {
                            .Connection = currentConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = currentCacheItem.QueryTimeout,
                            .CommandText = currentCacheItem.ProcName
                        }

                        ' SQLParameters builds new objects on each read, so these do not clash
                        ' with the list stored in Parameters above.
                        currentSQLCommand.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

                        currentSQLAdapter.SelectCommand = currentSQLCommand

                        ' BeginLoadData turns off notifications, index upkeep and constraints
                        ' during Fill; EndLoadData turns them back on.
                        currentDataTable.BeginLoadData()

                        currentSQLAdapter.Fill(currentDataTable)

                        currentDataTable.EndLoadData()

                        'apply max rows to datatable
                        If currentDataTable.Rows.Count > currentCacheItem.MaxRows Then
                            ' If MaxRows is 500 and 620 rows come back, the first 500 are kept and
                            ' the entry is flagged. The row limit then restricts later reuse to
                            ' exact key matches.
                            currentCacheItem.IsMaxRows = True
                            currentDataTable = currentDataTable.AsEnumerable().Take(currentCacheItem.MaxRows).CopyToDataTable
                        End If

                        currentCacheItem.MasterData = currentDataTable
                        ' The entry is cached only after Fill succeeds, so a failed query leaves
                        ' nothing behind in the list.
                        CacheItemList.Add(currentCacheItem)

                        currentCacheItem.Finalise(activity, currentTimeRef)

                    Catch currentException As SqlClient.SqlException

                        ' A SqlException goes to a different optional slot of Finalise than other
                        ' exceptions do.
                        currentCacheItem.Finalise(activity, currentTimeRef, , , currentException)

                    Catch currentException As Exception

                        currentCacheItem.Finalise(activity, currentTimeRef, , currentException)

                    Finally

                        currentConnection?.CloseConn()
                        currentConnection.Dispose()
                        currentSQLAdapter.Dispose()

                    End Try

                    ' On failure the caller gets the unfiltered, uncached item, whose MasterData
                    ' may still be Nothing.
                    If currentCacheItem.Success = False Then
                        Return currentCacheItem
                    End If

                End If

                ' This also fires for cached entries that were truncated, not only for fresh
                ' fetches.
                If currentCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(currentCacheItem)
                End If

                Return currentCacheItem.ApplyLinq(StocktakeStockLocationID, StocktakeItemStatusID, StocktakeStockLocationName)

            Finally
                ' This runs on every exit, including cache hits, where ShowDALHourGlass was never
                ' called.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
