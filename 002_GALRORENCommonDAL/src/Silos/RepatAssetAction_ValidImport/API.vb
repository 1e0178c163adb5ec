' Serves repat asset action import rows from an in-memory cache, running
' usp_GetRepatAssetAction_ValidImport only when no unexpired cached item matches the requested ID.
' Get first drops expired entries and then looks for a match. On a miss it reads the timeout,
' cache expiry and row cap from the data layer settings, fills a DataTable, trims it to the cap,
' adds the item to CacheItemList and finalises it. Shared APSV hooks show and hide the hourglass,
' report trimmed results and record the last activity. Every query this instance runs uses the
' credentials given to the constructor.
Namespace Silos.RepatAssetAction_ValidImport
Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RepatAssetAction_ValidImport"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so no match and a duplicate ID both give
    ''' False; as the default property it is read as api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional RepatAssetActionID As Integer? = Nothing) As CacheItem
        ' Starts as an empty result for the requested ID and is replaced when a cached item
        ' matches.
        Dim otpt As New CacheItem(RepatAssetActionID)

        otpt.ProcName = "usp_GetRepatAssetAction_ValidImport"
        otpt.RootName = "RepatAssetAction_ValidImport"
        otpt.RootDisplayName = "RepatAssetAction_ValidImport"

        Dim errorSource As String = Nothing

        ' Each call, hit or miss, stamps the shared last-activity time.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            ' Count is read once, so each item present at the start is taken once and put back
            ' only if its expiry is still ahead; expired items are dropped.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next
            ' The match with the latest expiry is checked first and wins; both branches match on
            ' ExactMatch of the ID alone.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
                        otpt = item
                        Exit For
                    End If
                Else
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
                        otpt = item
                        Exit For
                    End If
                End If
            Next

            ' Items enter the list only after MasterData is set, so Nothing here means no cached
            ' match and the database must be queried.
            If otpt.MasterData Is Nothing Then
                ' The tick count becomes the ID that CacheExists looks up.
                otpt.CacheItemID = Date.Now.Ticks
                otpt.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetAction_ValidImport)
                otpt.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetAction_ValidImport)

                otpt.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetAction_ValidImport)

                Dim conn As New GALROREN.Common.DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim ad As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim started As Long = Date.Now.Ticks

                ' SQLParameters builds a new list on each read, so the stored list and the
                ' command's list are separate.
                otpt.Parameters = otpt.SQLParameters

                Try
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes a plain Exception carrying ConnectionError, which the
                    ' general Catch passes to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CType(otpt.QueryTimeout, Integer), .CommandText = otpt.ProcName}

                    cmd.Parameters.AddRange(otpt.SQLParameters.ToArray)

                    ad.SelectCommand = cmd

                    ' Turns off notifications, index upkeep and constraint checks while Fill loads
                    ' rows; EndLoadData turns them back on.
                    dt.BeginLoadData()

                    ad.Fill(dt)

                    dt.EndLoadData()

                    Dim MaxRows As Integer = dt.Rows.Count
                    ' With MaxRows 500 and 750 rows returned, IsMaxRows is set and only the first
                    ' 500 rows are kept; if MaxRows is Nothing the comparison yields Nothing,
                    ' treated as False, and nothing is trimmed.
                    If MaxRows > otpt.MaxRows Then
                        otpt.IsMaxRows = True

                        dt = dt.AsEnumerable.Take(otpt.MaxRows.Value).CopyToDataTable
                    End If

                    otpt.MasterData = dt

                    ' The item is cached before Finalise runs, so only results that loaded reach
                    ' the list.
                    CacheItemList.Add(otpt)

                    otpt.Finalise(errorSource, started, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' SQL errors and other exceptions go to Finalise in separate arguments.
                    otpt.Finalise(errorSource, started, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    otpt.Finalise(errorSource, started, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, so the connection and adapter are
                    ' released either way.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    ad.Dispose()
                End Try

                ' A failed load returns at once and skips the max-rows handler.
                If Not otpt.Success Then
                    Return otpt
                End If
            End If

            ' Fires for cached and fresh results whenever their rows were trimmed.
            If otpt.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(otpt)
            End If

            Return otpt

        Finally
            ' Runs on every exit, including cache hits where ShowDALHourGlass was never called.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
