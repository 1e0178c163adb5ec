' Serves asset models from an in-memory cache, keyed by asset type and an active-only flag, and
' queries the stored procedure only when no usable entry exists. Get purges expired entries, then
' picks a live entry; an untruncated entry fetched without the active filter can also serve an
' active-only request. A miss runs the query, trims the result to the row limit and caches the
' raw, unfiltered item. Every successful result passes through ApplyLinq, so callers receive a
' filtered copy rather than the cached entry.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetModel_InclAllModels
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance; the concurrent collection lets takes and adds
        ''' come from several threads.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetModel_InclAllModels"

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

        Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional IsActive As Boolean = False) As CacheItem
            ' Fresh item holding the requested keys; the With block keeps referring to it even if
            ' the variable is later pointed at a cached entry.
            Dim cacheitemToUse As New CacheItem(AssetTypeID, IsActive)
            With cacheitemToUse
                .ProcName = "usp_GetAssetModel_InclAllModels"
                .RootName = "AssetModel_InclAllModels"
                .RootDisplayName = "AssetModel_InclAllModels"
                Dim lookupValue As String = Nothing
                APSV.LastActivityDateTime = DateTime.Now

                Try
                    ' One timestamp for the whole purge, so every entry is judged against the same
                    ' instant.
                    Dim checkTime = DateTime.Now
                    Dim pendingCount As Integer = CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    ' The bound is the count at entry, so each entry is taken once; unexpired
                    ' entries are re-added and expired ones dropped.
                    For i As Integer = 1 To pendingCount
                        If Not CacheItemList.TryTake(takenItem) Then Exit For
                        If takenItem.ExpiryDateTime > checkTime Then CacheItemList.Add(takenItem)
                    Next
                    'find the first item that is not expired
                    For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                        ' Entries that expire latest are checked first. A truncated entry is
                        ' reused only on an exact match of both keys, because filtering a cut-off
                        ' table would leave out matching rows that fell past the limit.
                        If cachedItem.IsMaxRows Then
                            If GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) Then
                                cacheitemToUse = cachedItem
                                Exit For
                            Else
                                Continue For
                            End If
                        Else
                            If GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
                                ' An untruncated entry fetched with IsActive False holds every row
                                ' and can serve either request, because ApplyLinq filters
                                ' afterwards; one fetched with True serves only True. Example:
                                ' cached False, request True, so the entry is reused and then
                                ' filtered.
                                If Not cachedItem.IsActive OrElse cachedItem.IsActive = IsActive Then
                                    cacheitemToUse = cachedItem
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    'get it from the db if  a) it doesn't exist or b) it has expired
                    If IsNothing(cacheitemToUse.MasterData) Then
                        ' Reached only on a miss, because entries are added only after their table
                        ' is set; the tick count becomes the ID that CacheExists looks up.
                        .CacheItemID = DateTime.Now.Ticks
                        .QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel_InclAllModels)
                        .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel_InclAllModels)
                        .MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel_InclAllModels)
                        Dim connection As New DAL.Framework.Connection()
                        Dim command As SqlClient.SqlCommand
                        Dim da As New SqlClient.SqlDataAdapter, dt As New DataTable
                        Dim queryStartTime = DateTime.Now.Ticks
                        .Parameters = .SQLParameters
                        Try
                            APSV.ShowDALHourGlass?.Invoke()
                            ' A failed open is raised as an exception so the general handler
                            ' records it through Finalise.
                            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                            command = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheitemToUse.QueryTimeout, .CommandText = cacheitemToUse.ProcName}
                            command.Parameters.AddRange(.SQLParameters.ToArray())
                            da.SelectCommand = command
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()
                            Dim rc = dt.Rows.Count
                            ' Rows beyond the limit are cut off and flagged: with MaxRows 500 and
                            ' 620 rows returned, 500 are kept and IsMaxRows becomes True.
                            If rc > .MaxRows Then
                                .IsMaxRows = True
                                dt = dt.AsEnumerable.Take(.MaxRows).CopyToDataTable
                            End If
                            .MasterData = dt
                            ' The raw, unfiltered item is cached; filtering happens only in the
                            ' copy returned below.
                            CacheItemList.Add(cacheitemToUse)
                            .Finalise(lookupValue, queryStartTime, Nothing, Nothing, Nothing, False)
                        Catch ex As SqlClient.SqlException
                            .Finalise(lookupValue, queryStartTime, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            .Finalise(lookupValue, queryStartTime, Nothing, ex, Nothing, False)
                        Finally
                            If Not IsNothing(connection) Then connection.CloseConn()
                            connection.Dispose()
                            da.Dispose()
                        End Try
                        ' On failure the unfiltered item comes back as it is, skipping both the
                        ' max-rows hook and ApplyLinq.
                        If Not .Success Then Return cacheitemToUse
                    End If
                    If cacheitemToUse.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitemToUse)
                    ' Returns a copy with its own table, so callers never hold the cached entry.
                    Return cacheitemToUse.ApplyLinq(IsActive)
                Finally
                    ' Runs on a cache hit and after the early return as well.
                    APSV.HideDALHourGlass?.Invoke()
                End Try
            End With
        End Function

    End Class
End Namespace
