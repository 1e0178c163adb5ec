' Reads, saves and deletes service contract file rows through three stored procedures, and keeps
' read results in an in-memory cache. Get first drops expired entries and returns the newest
' cached entry whose ServiceContractID matches. When nothing matches, it runs the read procedure,
' trims the table to MaxRows and adds the result to the cache. Save and Delete run their
' procedures on a new connection and then, whether or not they succeed, clear this cache and six
' related ones through CacheExpiry. Each method stamps LastActivityDateTime, hands database errors
' to Finalise on its result object instead of throwing them, and hides the hourglass in an outer
' Finally.
Imports Microsoft.Data

Namespace Silos.ServiceContractFile
    Public Class API
        ''' <summary>
        ''' Set once in the constructor; every call opens its own connection with these values, so
        ''' no connection is held between calls.
        ''' </summary>
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every Get on this instance and cleared from outside by the CacheExpiry
        ''' classes, which is why it is Friend. A BlockingCollection lets the purge in Get take
        ''' items out and put them back one at a time.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ServiceContractFile"

        Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item carries this ID; both zero matches and duplicate
        ''' IDs give False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal ServiceContractID As Integer? = Nothing) As CacheItem
            ' Starts as a new, uncached item for the requested ID. If the cache search below finds
            ' nothing, this same object becomes the one that is queried, filled and cached.
            Dim foundCacheItem As New CacheItem(ServiceContractID) With {.ProcName = "usp_GetServiceContractFile",
                                                                         .RootName = "ServiceContractFile",
                                                                         .RootDisplayName = "ServiceContractFile"}

            Dim onComplete As String = Nothing

            ' Stamped before any cache or database work, so a call served entirely from the cache
            ' still counts as activity.
            Common.Helpers.APSV.LastActivityDateTime() = Date.Now()

            ' This Try has no Catch; it exists so HideDALHourGlass runs on every exit, including a
            ' cache hit where the hourglass was never shown.
            Try
                'Cache ExpiryDateTime set in CacheItem.CacheExpiryMinuites which uses the value retrieved from the DB in CacheItem.SetDBValues
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each item present at the start is taken
                    ' exactly once. An item is put back only if it has not expired. With the
                    ' queue's first-in-first-out order, three items A (expired), B and C leave B
                    ' and C behind.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'get most recent from cache, not expired, 
                'which are non masterdata loades with no more records than the max rowcount above 
                'or a masterdata load or a non masterdata with identical parameter values
                For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                    ' Both branches apply the same ExactMatch test, so the item chosen is the
                    ' match with the latest ExpiryDateTime whether or not it was truncated.
                    If item.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                            foundCacheItem = item
                            Exit For
                        End If
                    Else
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                            foundCacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' A freshly built item has no MasterData, so only a cache miss reaches the
                ' database. A cache hit already holds its table and skips straight to the max-rows
                ' check.
                If foundCacheItem.MasterData Is Nothing Then
                    ' Current ticks give each new cache entry a distinct ID, which CacheExists
                    ' later looks up.
                    foundCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are all read per procedure from
                    ' DataLayer, so changing them there changes this query without touching this
                    ' file.
                    foundCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContractFile)
                    foundCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContractFile)
                    foundCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContractFile)

                    Dim openConnection As New Framework.Connection
                    Dim SQLCommand As SqlClient.SqlCommand
                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    ' Captured before the connection opens and handed to every Finalise call, on
                    ' success or failure.
                    Dim startTimeTicks As Long = DateTime.Now.Ticks

                    'For caching build the parmeter collection from scratch
                    'caching dissects the params into the item, so that they can be compared against the cache
                    foundCacheItem.Parameters = foundCacheItem.SQLParameters

                    Try
                        ' The hourglass is shown only on the database path; the outer Finally
                        ' hides it.
                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                        'Open the Database connection
                        '----------------------------------------------------------------------------------------
                        If Not openConnection.OpenConn(_appDbCredentials.Server,
                                                       _appDbCredentials.Database,
                                                       _appDbCredentials.UserName,
                                                       _appDbCredentials.Password) _
                        Then
                            ' A failed open becomes a general Exception, which the second Catch
                            ' below passes to Finalise.
                            Throw New Exception(openConnection.ConnectionError)
                        End If

                        'Set the Stored Procedure
                        '----------------------------------------------------------------------------------------
                        SQLCommand = New SqlClient.SqlCommand With {
                            .Connection = openConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = foundCacheItem.QueryTimeout,
                            .CommandText = foundCacheItem.ProcName
                        }
                        ' Reading SQLParameters builds a new list, so this is not the same list
                        ' that was stored in Parameters just above.
                        SQLCommand.Parameters.AddRange(foundCacheItem.SQLParameters.ToArray)
                        sqlDataAdapter.SelectCommand = SQLCommand

                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraints while Fill loads the rows.
                        dataTable.BeginLoadData()
                        sqlDataAdapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        'Handle when more rows retrieved than is desired
                        '------------------------------------------------                    
                        Dim actualRowCount As Integer = dataTable.Rows.Count
                        ' With MaxRows 500 and 650 rows returned, IsMaxRows is set and only the
                        ' first 500 rows are kept. If MaxRows is 0 and any rows come back, Take
                        ' yields nothing and CopyToDataTable throws, which lands in the general
                        ' Catch.
                        If actualRowCount > foundCacheItem.MaxRows Then
                            foundCacheItem.IsMaxRows = True

                            'Return only desired number of rows
                            dataTable = dataTable.AsEnumerable.Take(foundCacheItem.MaxRows).CopyToDataTable
                        End If

                        ' The item is cached only after its table is assigned; any exception
                        ' before this line keeps a failed load out of the cache.
                        foundCacheItem.MasterData = dataTable
                        CacheItemList.Add(foundCacheItem)

                        ' No exception arguments are passed, marking a successful load.
                        foundCacheItem.Finalise(onComplete, startTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlClient.SqlException
                        ' SqlException goes in the fifth argument and any other exception in the
                        ' fourth, so Finalise can tell the two apart.
                        foundCacheItem.Finalise(onComplete, startTimeTicks, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception
                        foundCacheItem.Finalise(onComplete, startTimeTicks, Nothing, ex, Nothing, False)

                    Finally
                        'Close and dispose the database connection
                        '----------------------------------------------------------------------------------------
                        openConnection?.CloseConn()
                        ' Runs even when OpenConn failed, so Dispose must cope with a connection
                        ' that never opened.
                        openConnection.Dispose()
                        sqlDataAdapter.Dispose()

                    End Try
                    'End Database Call
                    '****************************************************************************************
                    If Not foundCacheItem.Success Then
                        ' A failed item returns here, before any max-rows handling; the outer
                        ' Finally still hides the hourglass.
                        Return foundCacheItem
                    End If
                End If

                ' A cached item keeps IsMaxRows, so every cache hit on a truncated result invokes
                ' the handler again, not only the first load.
                If foundCacheItem.IsMaxRows Then
                    Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(foundCacheItem)
                End If

                Return foundCacheItem
            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Returns the ServiceContractFileID that the procedure writes back, in ReturnValue, along
        ''' with success or failure from Finalise.
        ''' </summary>
        Public Function Save(ByVal FileRefID As Integer?, ByVal ServiceContractFileID As Integer?, ByVal ServiceContractID As Integer?) As Framework.ProcResult
            Dim ParameterList As New List(Of SqlClient.SqlParameter)

            Dim onComplete As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime() = Date.Now()

            ' Parameters refers to the same list that is filled below, so the added parameters
            ' show on the result object too.
            Dim procResult As New Framework.ProcResult() With {.ProcName = "usp_SaveServiceContractFile",
                                                               .RootName = "ServiceContractFile",
                                                               .Parameters = ParameterList,
                                                               .ProcType = Constants.Enums.ProcType.SAVE}

            ' This Try has no Catch, so an exception while building parameters reaches the caller,
            ' after the hourglass is hidden.
            Try
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
                ' InputOutput carries the caller's ID in and the procedure's ID back out; it is
                ' read after execution.
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractFileID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceContractFileID))
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                Dim openConnection As New Framework.Connection
                Dim SQLCommand As SqlClient.SqlCommand
                Dim startTimeTicks As Long = DateTime.Now.Ticks
                Try
                    If Not openConnection.OpenConn(_appDbCredentials.Server,
                               _appDbCredentials.Database,
                               _appDbCredentials.UserName,
                               _appDbCredentials.Password) _
                    Then
                        Throw New Exception(openConnection.ConnectionError)
                    End If

                    SQLCommand = New SqlClient.SqlCommand With {
                        .Connection = openConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceContractFile),
                        .CommandText = procResult.ProcName
                    }
                    SQLCommand.Parameters.AddRange(ParameterList.ToArray) 'if you don't to do this may cause you to not see a value come back even though it is in the collection

                    ' Run with ExecuteNonQuery because only the output parameter matters, not a
                    ' result set.
                    SQLCommand.ExecuteNonQuery()

                    'Handle Return value
                    If SQLCommand.Parameters("@ServiceContractFileID").Value Is DBNull.Value Then
                        ' At this point the procedure has already run; a missing output value is
                        ' reported through Finalise as a failure.
                        Throw New Exception("No value was returned for ServiceContractFileID")
                    Else
                        procResult.ReturnValue = CType(SQLCommand.Parameters("@ServiceContractFileID").Value, Integer?)
                    End If

                    If Not Common.Helpers.APSV.IsWeb Then
                        ' Called only when IsWeb is False, and only after the procedure succeeded.
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19560)
                    End If

                    procResult.Finalise(onComplete, startTimeTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException

                    procResult.Finalise(onComplete, startTimeTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    procResult.Finalise(onComplete, startTimeTicks, Nothing, ex, Nothing, False)

                Finally
                    ' In Finally, so all seven related cache lists, this class's own included, are
                    ' cleared even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Close and dispose the database connection
                    '----------------------------------------------------------------------------------------
                    openConnection?.CloseConn()
                    openConnection.Dispose()

                End Try

                ' Returned on both success and failure; callers check the result rather than
                ' catching exceptions.
                Return procResult
            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as Save, but reads no output value. The ProcName set on the result is shown
        ''' in error messages.
        ''' </summary>
        Public Function Delete(ByVal ServiceContractFileID As Integer?) As Framework.ProcResult
            Dim ParameterList As New List(Of SqlClient.SqlParameter)

            Dim onComplete As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime() = Date.Now()

            'Set the Stored Procedure name in the Return Object, shows in message in the event of errors
            '********************************************************************************************************       
            Dim procResult As New Framework.ProcResult() With {.ProcName = "usp_DeleteServiceContractFile",
                                                               .RootName = "ServiceContractFile",
                                                               .Parameters = ParameterList,
                                                               .ProcType = Constants.Enums.ProcType.DELETE}
            Try
                'Set up the parameters
                '****************************************************************************************                        
                ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractFileID", SqlDbType.Int, ParameterDirection.Input, ServiceContractFileID))

                'Call the procedure
                '****************************************************************************************

                'Add a connection to the database
                '----------------------------------------------------------------------------------------
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                ' Created before the inner Try, so the Finally can always close and dispose it.
                Dim openConnection As New Framework.Connection
                Dim startTimeTicks As Long = DateTime.Now.Ticks
                Try
                    If Not openConnection.OpenConn(_appDbCredentials.Server,
                                                   _appDbCredentials.Database,
                                                   _appDbCredentials.UserName,
                                                   _appDbCredentials.Password) _
                    Then
                        Throw New Exception(openConnection.ConnectionError)
                    End If

                    'Set the Stored Procedure
                    '----------------------------------------------------------------------------------------
                    Dim SQLCommand As New SqlClient.SqlCommand With {
                        .Connection = openConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteServiceContractFile),
                        .CommandText = procResult.ProcName
                    }
                    SQLCommand.Parameters.AddRange(ParameterList.ToArray)

                    'Execute the Store Procedure
                    '----------------------------------------------------------------------------------------
                    SQLCommand.ExecuteNonQuery()

                    If Not Common.Helpers.APSV.IsWeb Then
                        ' Runs only when IsWeb is False, after the procedure has completed without
                        ' error.
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19558)
                    End If
                    procResult.Finalise(onComplete, startTimeTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    procResult.Finalise(onComplete, startTimeTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    procResult.Finalise(onComplete, startTimeTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Clears the same seven cache lists as after a save, whether the delete
                    ' succeeded or not.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    'Close and dispose the database connection
                    '----------------------------------------------------------------------------------------
                    openConnection?.CloseConn()
                    openConnection.Dispose()
                End Try

                Return procResult
            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
