' Serves asset-storage rows for a sales order line from an in-memory cache backed by a stored
' procedure, and saves or deletes single records through other procedures. Get first drops expired
' entries and reuses the newest matching one. On a miss it opens a connection with the stored
' credentials, fills a table, caps it at the configured row limit and caches it. Save and Delete
' each open their own connection, run one procedure, report the outcome through Finalise on the
' returned result, and then expire related cache. Each public call stamps
' APSV.LastActivityDateTime and ends by invoking the hourglass hide callback.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.AssetStorage
Public Class API
    ''' <summary>
    ''' Server, database, user name and password for every connection this class opens; set once in
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Shared cache of fetched results; Get both prunes it and appends to it, using a thread-safe
    ''' collection for the take and add calls.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item carries this ID, so no match and a duplicate ID both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "AssetStorage"

        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the cached item whose SalesOrderLineID matches, or a freshly queried one; the
    ''' argument is passed to the CacheItem constructor, whose SQLParameters become the procedure's
    ''' parameters.
    ''' </summary>
    Public Function [Get](Optional SalesOrderLineID As Integer? = Nothing
                         ) As CacheItem
        ' Default result for a miss; it is replaced if a cached match is found, and its MasterData
        ' stays Nothing until filled, which is how a miss is detected below.
        Dim cacheItem As New CacheItem(SalesOrderLineID)
        cacheItem.ProcName = "usp_GetAssetStorage"
        cacheItem.RootName = "AssetStorage"
        cacheItem.RootDisplayName = "AssetStorage"

        Dim errorLogID As String = vbNullString
        APSV.LastActivityDateTime = Date.Now

        Try
            'remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                ' Takes each item once and re-adds only those not yet expired. The loop runs for
                ' the starting count, and with the default queue ordering re-added items go to the
                ' back, so none is taken twice. If the collection empties early, TryTake fails and
                ' the loop stops.
                Dim item2 As CacheItem = Nothing
                If Not CacheItemList.TryTake(item2) Then Exit For
                If item2.ExpiryDateTime > Date.Now Then CacheItemList.Add(item2)
            Next

            'get latest un-expired cache item
            For Each item In (From ci As CacheItem In CacheItemList
                              Order By ci.ExpiryDateTime Descending)
                ' Items are visited newest expiry first, so the first ExactMatch on
                ' SalesOrderLineID wins; truncated and full results are matched the same way.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next

            'if cache does not exist or has expired, get data
            If cacheItem.MasterData Is Nothing Then
                ' The current tick count becomes the new item's ID, which CacheExists looks up.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStorage)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStorage)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStorage)

                Dim galrorenConn As New Framework.Connection
                Dim command As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim data As New DataTable
                Dim start As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception carrying the connection error so
                    ' it reaches the general Catch and is recorded by Finalise.
                    If Not galrorenConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(galrorenConn.ConnectionError)

                    command = New SqlClient.SqlCommand() With {.Connection = galrorenConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    command.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                    adapter.SelectCommand = command

                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' during Fill; EndLoadData restores them.
                    data.BeginLoadData()
                    adapter.Fill(data)
                    data.EndLoadData()

                    ' If MaxRows is Nothing the comparison yields Nothing and the table is kept
                    ' whole. For example, with MaxRows 500 and 620 rows returned, IsMaxRows
                    ' becomes True and only the first 500 rows are kept.
                    If data.Rows.Count > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        data = data.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable()
                    End If

                    cacheItem.MasterData = data
                    ' The item is cached before Finalise runs, so only a failure during the open,
                    ' query or fill keeps it out of the cache.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(errorLogID, start, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    cacheItem.Finalise(errorLogID, start, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    cacheItem.Finalise(errorLogID, start, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure so the connection and adapter are released
                    ' either way.
                    galrorenConn?.CloseConn()
                    galrorenConn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed query returns at once, skipping the max-rows callback; the outer
                ' Finally still hides the hourglass.
                If Not cacheItem.Success Then Return cacheItem
            End If

            ' Lets the host react when a result was cut to the row limit, including a cache hit on
            ' an item truncated earlier.
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem
        Finally
            ' Runs for cache hits too, although the hourglass is only shown when the database is
            ' queried.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Runs usp_SaveAssetStorage with the four values and returns the AssetStorageID the procedure
    ''' hands back in ReturnValue. Errors from the connection and the procedure are recorded through
    ''' Finalise rather than rethrown.
    ''' </summary>
    Public Function Save(AssetStorageID As Integer?,
                         EndDate As Date?,
                         SalesOrderLineID As Integer?,
                         StartDate As Date?
                        ) As Framework.ProcResult

        Dim parameterList As New List(Of SqlClient.SqlParameter)
        Dim errorLogID As String = vbNullString
        APSV.LastActivityDateTime = Date.Now

        Try
            ' InputOutput so the procedure can send back the ID it saved, which is read after
            ' execution.
            parameterList.Add(Helpers.ParameterHelper.CreateParameter("AssetStorageID", SqlDbType.Int, ParameterDirection.InputOutput, AssetStorageID))

            parameterList.Add(Helpers.ParameterHelper.CreateParameter("EndDate", SqlDbType.Date, ParameterDirection.Input, EndDate))

            parameterList.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            parameterList.Add(Helpers.ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))

            Dim procResult As New Framework.ProcResult With {.ProcName = "usp_SaveAssetStorage",
                                                             .RootName = "AssetStorage",
                                                             .Parameters = parameterList,
                                                             .ProcType = Constants.Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke()
            Dim galrorenConn As New Framework.Connection
            Dim command As SqlClient.SqlCommand
            Dim start As Long = Date.Now.Ticks

            Try
                If Not galrorenConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(galrorenConn.ConnectionError)
                End If

                command = New SqlClient.SqlCommand() With {.Connection = galrorenConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAssetStorage), .CommandText = procResult.ProcName}
                command.Parameters.AddRange(parameterList.ToArray)

                command.ExecuteNonQuery()

                ' A DBNull ID means the procedure gave no key back; it is treated as a failure and
                ' reaches the general Catch.
                If command.Parameters("@AssetStorageID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for AssetStorageID")
                End If
                procResult.ReturnValue = CType(command.Parameters("@AssetStorageID").Value, Integer?)

                ' Outside the web host, records a web-cache expiry entry through DBWebCacheExpiry
                ' with a fixed code.
                If APSV.IsWeb = False Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(17125)
                End If

                procResult.Finalise(errorLogID, start, Nothing, Nothing, Nothing, False)
            Catch sqlex As SqlClient.SqlException
                procResult.Finalise(errorLogID, start, Nothing, Nothing, sqlex, False)

            Catch ex As Exception
                procResult.Finalise(errorLogID, start, Nothing, ex, Nothing, False)
            Finally
                ' Cache expiry runs in Finally, so related cache is cleared even when the save
                ' fails.
                CacheExpiry.ExpireSaveRelatedCache()
                galrorenConn?.CloseConn()
                galrorenConn.Dispose()
            End Try

            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Runs usp_DeleteAssetStorage for one ID with the same connection, logging and cache-expiry
    ''' pattern as Save, but reads no output value.
    ''' </summary>
    Public Function Delete(AssetStorageID As Integer?
                          ) As Framework.ProcResult

        Dim parameterList As New List(Of SqlClient.SqlParameter)
        Dim errorLogID As String = vbNullString
        APSV.LastActivityDateTime = Date.Now

        Try
            parameterList.Add(Helpers.ParameterHelper.CreateParameter("AssetStorageID", SqlDbType.Int, ParameterDirection.Input, AssetStorageID))

            Dim procResult As New Framework.ProcResult With {.ProcName = "usp_DeleteAssetStorage",
                                                             .RootName = "AssetStorage",
                                                             .Parameters = parameterList,
                                                             .ProcType = Constants.Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()
            Dim galrorenConn As New Framework.Connection
            Dim command As SqlClient.SqlCommand
            Dim start As Long = Date.Now.Ticks

            Try
                If Not galrorenConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(galrorenConn.ConnectionError)
                End If

                command = New SqlClient.SqlCommand() With {.Connection = galrorenConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAssetStorage), .CommandText = procResult.ProcName}
                command.Parameters.AddRange(parameterList.ToArray)

                command.ExecuteNonQuery()

                If APSV.IsWeb = False Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(17123)
                End If

                procResult.Finalise(errorLogID, start, Nothing, Nothing, Nothing, False)
            Catch sqlex As SqlClient.SqlException
                procResult.Finalise(errorLogID, start, Nothing, Nothing, sqlex, False)

            Catch ex As Exception
                procResult.Finalise(errorLogID, start, Nothing, ex, Nothing, False)
            Finally
                ' As in Save, related cache is expired whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                galrorenConn?.CloseConn()
                galrorenConn.Dispose()
            End Try

            ' Success or failure is carried by the result from Finalise; exceptions from the
            ' connection or procedure are not rethrown to the caller.
            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
