' Returns the active recipient list for repat asset notifications, caching
' usp_GetRepatAssetAllOwner_RecipientList results per IsExternal flag. Get prunes expired entries
' and reuses a cached item whose flag can serve the request. Otherwise it queries the database
' with the flag, trims the rows to the configured cap and caches the item. A successful result is
' returned through ApplyLinq, which builds a filtered copy, so the cached table is never narrowed.
' APSV hooks show and hide the hourglass, report trimmed results and record activity.
Namespace Silos.RepatAssetAllOwner_RecipientList
Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RepatAssetAllOwner_RecipientList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' To retrieve an active list of recipients of RepatAsset notifications
    ''' </summary>
    Public Function [Get](Optional IsExternal As Boolean = False) As CacheItem
        ' Starts as an empty result for the requested flag and is replaced on a cache hit.
        Dim otpt As New CacheItem(IsExternal)

        otpt.ProcName = "usp_GetRepatAssetAllOwner_RecipientList"
        otpt.RootName = "RepatAssetAllOwner_RecipientList"
        otpt.RootDisplayName = "RepatAssetAllOwner_RecipientList"

        Dim errorSource As String = Nothing

        ' Each call stamps the shared last-activity time, even on a cache hit.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            ' Count is read once; each item is taken once and re-added only while unexpired.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next
            ' The item with the latest expiry is tried first.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A trimmed item may be missing rows, so it only serves a request with the same
                ' flag.
                If item.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.IsExternal, IsExternal) Then
                        otpt = item
                        Exit For
                    End If
                Else
                    ' An untrimmed item loaded with IsExternal False serves either request,
                    ' because ApplyLinq later keeps only ISEXTERNAL rows for a True request; an
                    ' external item serves only True requests.
                    If Not item.IsExternal OrElse item.IsExternal = IsExternal Then
                        otpt = item
                        Exit For
                    End If
                End If
            Next

            ' Cached items always have MasterData, so Nothing means a miss and a database query.
            If otpt.MasterData Is Nothing Then
                ' This tick count is the ID that CacheExists checks.
                otpt.CacheItemID = Date.Now.Ticks
                otpt.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetAllOwner_RecipientList)
                otpt.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetAllOwner_RecipientList)

                otpt.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetAllOwner_RecipientList)

                Dim conn As New GALROREN.Common.DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim ad As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim started As Long = Date.Now.Ticks

                ' The stored list and the command's list are built separately by SQLParameters.
                otpt.Parameters = otpt.SQLParameters

                Try
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as a plain Exception and reaches the general Catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CType(otpt.QueryTimeout, Integer), .CommandText = otpt.ProcName}

                    cmd.Parameters.AddRange(otpt.SQLParameters.ToArray)

                    ad.SelectCommand = cmd

                    ' Suspends notifications, index upkeep and constraint checks during Fill.
                    dt.BeginLoadData()

                    ad.Fill(dt)

                    dt.EndLoadData()

                    Dim MaxRows As Integer = dt.Rows.Count
                    ' With a cap of 200 and 300 rows returned, IsMaxRows is set and rows 201 to
                    ' 300 are dropped; a Nothing cap skips trimming.
                    If MaxRows > otpt.MaxRows Then
                        otpt.IsMaxRows = True

                        dt = dt.AsEnumerable.Take(otpt.MaxRows.Value).CopyToDataTable
                    End If

                    otpt.MasterData = dt

                    ' Only loaded results are cached, and this happens before Finalise.
                    CacheItemList.Add(otpt)

                    otpt.Finalise(errorSource, started, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    otpt.Finalise(errorSource, started, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    otpt.Finalise(errorSource, started, Nothing, ex, Nothing, False)
                Finally
                    ' Releases the connection and adapter whether or not the query succeeded.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    ad.Dispose()
                End Try

                ' Failures return the unfiltered item without calling the max-rows handler.
                If Not otpt.Success Then
                    Return otpt
                End If
            End If

            If otpt.IsMaxRows Then
                ' Called for trimmed results whether they were cached or fresh.
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(otpt)
            End If

            ' Returns a new item filtered for the requested flag, leaving the cached item and its
            ' table unchanged.
            Return otpt.ApplyLinq(IsExternal)

        Finally
            ' Hides the hourglass on every exit, cache hits included.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
