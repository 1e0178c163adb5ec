' Serves one stored procedure's rows, filtered by asset type and client, from an in-memory cache,
' and goes to the database only when no cached entry matches. Get first drops expired entries from
' the shared CacheItemList, then looks for a live entry whose two keys match. If none matches, it
' opens a connection with the stored credentials, fills a table, trims it to the row limit, caches
' the new item and finalises it. On a hit the cached instance itself is returned, so every caller
' of the same keys shares one object.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetModel_ForeignAssetDecisionInProgress

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance; the concurrent collection lets TryTake and
        ''' Add run from several threads.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetModel_ForeignAssetDecisionInProgress"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry carries this ID; no entry or duplicate entries
                ' both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As CacheItem
            ' Starts as a fresh item holding the requested keys and is filled from the database on
            ' a miss; the With block keeps referring to this fresh item even after the variable is
            ' pointed at a cached entry.
            Dim cacheitemToUse As New CacheItem(AssetTypeID, ClientID)
            With cacheitemToUse
                .ProcName = "usp_GetAssetModel_ForeignAssetDecisionInProgress"
                .RootName = "AssetModel_ForeignAssetDecisionInProgress"
                .RootDisplayName = "AssetModel_ForeignAssetDecisionInProgress"
                Dim lookupValue As String = Nothing
                APSV.LastActivityDateTime = DateTime.Now

                Try
                    ' Purge pass: the bound is the count at entry, so each entry is taken once,
                    ' and only unexpired ones are put back while expired ones are dropped; a
                    ' failed TryTake means the list was emptied meanwhile.
                    For pass = 1 To CacheItemList.Count
                        Dim takenItem As CacheItem = Nothing
                        If Not CacheItemList.TryTake(takenItem) Then Exit For
                        If takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
                    Next
                    'find the first item that is not expired
                    For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                        ' Entries that expire latest are checked first, so the freshest match
                        ' wins; both keys must match whether or not the entry was truncated.
                        If cachedItem.IsMaxRows Then
                            If GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                                cacheitemToUse = cachedItem
                                Exit For
                            Else
                                Continue For
                            End If
                        Else
                            If GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                                cacheitemToUse = cachedItem
                                Exit For
                            End If
                        End If
                    Next
                    'get it from the db if  a) it doesn't exist or b) it has expired
                    If IsNothing(cacheitemToUse.MasterData) Then
                        ' Reached only on a miss, because entries are added to the list only after
                        ' their table is set; the tick count becomes the ID that CacheExists looks
                        ' up.
                        .CacheItemID = DateTime.Now.Ticks
                        ' Timeout, expiry minutes and row limit are read per procedure before the
                        ' query runs.
                        .QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel_ForeignAssetDecisionInProgress)
                        .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel_ForeignAssetDecisionInProgress)
                        .MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel_ForeignAssetDecisionInProgress)
                        Dim connection As New DAL.Framework.Connection()
                        Dim command As SqlClient.SqlCommand
                        Dim da As New SqlClient.SqlDataAdapter, dt As New DataTable
                        Dim queryStartTime = DateTime.Now.Ticks
                        .Parameters = .SQLParameters
                        Try
                            APSV.ShowDALHourGlass?.Invoke()
                            ' A failed open is raised as an exception so the general handler below
                            ' records it through Finalise.
                            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                            command = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheitemToUse.QueryTimeout, .CommandText = cacheitemToUse.ProcName}
                            ' SQLParameters builds new parameter objects on every read, so the
                            ' command never shares the objects stored in .Parameters; a
                            ' SqlParameter can belong to only one parameter collection.
                            command.Parameters.AddRange(.SQLParameters.ToArray())
                            da.SelectCommand = command
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()
                            Dim rc = dt.Rows.Count
                            ' Rows beyond the limit are cut off and the item is flagged: with
                            ' MaxRows 500 and 620 rows returned, the first 500 are kept and
                            ' IsMaxRows becomes True.
                            If rc > .MaxRows Then
                                .IsMaxRows = True
                                dt = dt.AsEnumerable.Take(.MaxRows).CopyToDataTable
                            End If
                            .MasterData = dt
                            ' Only a successful query is cached; on either exception path the item
                            ' is finalised with the error and never added.
                            CacheItemList.Add(cacheitemToUse)
                            .Finalise(lookupValue, queryStartTime, Nothing, Nothing, Nothing, False)
                        Catch ex As SqlClient.SqlException
                            .Finalise(lookupValue, queryStartTime, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            .Finalise(lookupValue, queryStartTime, Nothing, ex, Nothing, False)
                        Finally
                            ' Runs on success and failure alike, so the connection and adapter are
                            ' released either way.
                            If Not IsNothing(connection) Then connection.CloseConn()
                            connection.Dispose()
                            da.Dispose()
                        End Try
                        ' A failed item goes back uncached and skips the max-rows hook; the outer
                        ' Finally still hides the hourglass.
                        If Not .Success Then Return cacheitemToUse
                    End If
                    ' Fires for cached and freshly queried results alike whenever the data was
                    ' truncated.
                    If cacheitemToUse.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitemToUse)
                Finally
                    ' Runs on a cache hit too, where the hourglass was never shown, and after the
                    ' early return above.
                    APSV.HideDALHourGlass?.Invoke()
                End Try
            End With
            Return cacheitemToUse
        End Function

    End Class
End Namespace
