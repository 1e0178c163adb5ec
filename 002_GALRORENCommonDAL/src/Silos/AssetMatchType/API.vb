' Serves AssetMatchType rows from an in-memory cache and runs the stored procedure only when no
' usable cached entry exists. Get first drops expired entries from the shared collection. It then
' looks for a reusable entry, newest expiry first. On a miss it queries the database, caps the
' rows at MaxRows and stores the new entry. Every successful path ends with CacheItem.ApplyLinq,
' which returns a filtered copy. APSV callbacks show and hide an hourglass and report results that
' were capped.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.AssetMatchType
Imports Microsoft.Data.SqlClient

Namespace Silos.AssetMatchType
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance. BlockingCollection allows entries to be taken and
    ''' re-added while other calls read it.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetMatchType"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True only when exactly one entry has the id, so both zero and duplicate ids
            ' give False.
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional ByVal IsAllCheckedInAsset As Boolean = False) As CacheItem

        ' Starts with MasterData unset. If no cached entry is chosen below, it stays unset, and
        ' the check at the miss branch triggers a database fetch.
        Dim cacheItem As New CacheItem(IsAllCheckedInAsset)
        With cacheItem
            .ProcName = "usp_GetAssetMatchType"
            .RootName = "AssetMatchType"
            .RootDisplayName = "AssetMatchType"
        End With
        Dim fullMethodName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' Remove any expired cacheItems that may be lying around
            Dim takenItem As CacheItem = Nothing
            ' The loop runs once per entry counted at the start. Each entry is taken and re-added
            ' only if it has not expired, so expired entries are dropped from the collection.
            For i As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
                    CacheItemList.Add(takenItem)
                End If
            Next
            ' Check for a non expired matching cacheItem with sufficient rows
            For Each item As CacheItem In (From item1 As CacheItem In CacheItemList Order By item1.ExpiryDateTime Descending)
                ' A capped entry holds only part of the data, so it is reused only when its flag
                ' passes ExactMatch against the request.
                If item.IsMaxRows Then
                    If item.IsAllCheckedInAsset.ExactMatch(IsAllCheckedInAsset) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    ' An uncapped entry fetched with the flag False serves any request, because
                    ' ApplyLinq filters it afterwards. For example, a cached False entry answers a
                    ' True request, but a cached True entry answers only True requests.
                    If item.IsAllCheckedInAsset = False OrElse item.IsAllCheckedInAsset = IsAllCheckedInAsset Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next
            ' No valid cachedItem
            If cacheItem.MasterData Is Nothing Then
                ' The current tick count becomes the id of the new entry.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetMatchType)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetMatchType)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetMatchType)

                Dim conn As New Connection
                Dim cmd As SqlCommand = Nothing
                Dim sqlDataAdaptor As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim ticks As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    ' The command timeout, expiry and row cap all come from per-procedure settings
                    ' read just above.
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    ' SQLParameters builds a new list on each read, so these parameter objects are
                    ' not the ones stored in Parameters.
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlDataAdaptor.SelectCommand = cmd
                    dataTable.BeginLoadData()
                    sqlDataAdaptor.Fill(dataTable)
                    dataTable.EndLoadData()
                    ' For example, with MaxRows 500 and 620 rows fetched, only the first 500 rows
                    ' are kept and the entry is marked capped.
                    If dataTable.Rows.Count > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End If
                    cacheItem.MasterData = dataTable
                    ' The entry is cached only after a successful fill, so a failed query is never
                    ' stored.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(fullMethodName, ticks)
                Catch ex As SqlException
                    ' Each outcome calls Finalise with the start ticks. A SqlException and any
                    ' other exception are passed in different argument positions.
                    cacheItem.Finalise(fullMethodName, ticks, Nothing, Nothing, ex)
                Catch ex As Exception
                    cacheItem.Finalise(fullMethodName, ticks, Nothing, ex)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    sqlDataAdaptor.Dispose()
                End Try

                ' A failed fetch is returned unfiltered, and the capped-row handler is skipped.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If

            End If

            If cacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If
            ' Callers get a new item built from the cached one, so the entry held in the cache is
            ' never handed out.
            Return cacheItem.ApplyLinq(IsAllCheckedInAsset)
        Finally
            ' Runs on every exit, including cache hits and errors, even though the hourglass is
            ' shown only on the fetch path.
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class
End Namespace
