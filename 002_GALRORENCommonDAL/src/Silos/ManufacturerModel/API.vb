' Fetches manufacturer-model rows through usp_GetManufacturerModel and keeps each fetched result
' set as a CacheItem in an in-process collection. It also writes and removes records through the
' save and delete procedures. Get first drops expired items and then looks for a cached item whose
' stored parameters cover the request. Only on a miss does it open a connection, fill a DataTable,
' trim it to the configured row limit and add it to the collection. Successful reads pass through
' CacheItem.ApplyLinq, and Save and Delete always finish by calling CacheExpiry, so the next Get
' goes back to the database.
Option Strict On
Option Explicit On
Option Infer Off

Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.ManufacturerModel

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by concurrent callers. With the default constructor a BlockingCollection is
        ''' backed by a queue, so TryTake removes from the front and Add appends at the back; the
        ''' expiry sweep in Get relies on this to visit each item once.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ManufacturerModel"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts the items carrying the id, so the result is True only when exactly one
                ' matches; two items created with the same tick value would report False.
                Return CacheItemList.
                    Where(
                        Function(item)
                            Return item.CacheItemID = id
                        End Function).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' An argument left as Nothing widens the request: the procedure receives it unset and
        ''' ApplyLinq skips that column. Returns a new filtered CacheItem, or, when the query fails,
        ''' the unfiltered item as Finalise left it.
        ''' </summary>
        Public Function [Get](
            Optional ByVal AssetModelID As Integer? = Nothing,
            Optional ByVal ManufacturerID As Integer? = Nothing,
            Optional ByVal AssetTypeID As Integer? = Nothing
            ) As CacheItem

            ' This item is used only on a cache miss; on a hit it is replaced by the cached item,
            ' and the request values reach ApplyLinq as this method's own arguments instead.
            Dim thisItem As New CacheItem(AssetModelID, ManufacturerID, AssetTypeID)
            thisItem.ProcName = "usp_GetManufacturerModel"
            thisItem.RootName = "ManufacturerModel"
            thisItem.RootDisplayName = "ManufacturerModel"
            Dim errLogID As String = Nothing

            ' activity tracking
            APSV.LastActivityDateTime = Date.Now

            Try

                ' remove all the expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    ' The loop runs once per item counted at the start. Each pass takes one item
                    ' and puts it back only if it has not expired yet, so an item whose
                    ' ExpiryDateTime is now or earlier is dropped. If another thread empties the
                    ' collection first, TryTake returns False and the pass does nothing.
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' check if the cache contains the required item
                ' if so returns the first found ordered by ExpiryDateTime descending (the equal latest)
                Dim existingCacheItem As CacheItem = Nothing

                ' Newest expiry first, so the most recently fetched usable item wins. A max-rows
                ' item was truncated, so it is accepted only when all three of its parameters pass
                ' ExactMatch. A complete item needs only the parameters it was fetched with to
                ' pass, and ApplyLinq handles the rest. Example: an item fetched with only
                ' ManufacturerID 5 serves a request for ManufacturerID 5 and AssetTypeID 2, and
                ' ApplyLinq then keeps the AssetTypeID 2 rows.
                For Each possibleItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' matching on...
                    If possibleItem.IsMaxRows Then

                        ' ... max rows is more restrictive
                        If (Not possibleItem.AssetModelID.ExactMatch(AssetModelID)) OrElse
                                (Not possibleItem.ManufacturerID.ExactMatch(ManufacturerID)) OrElse
                                (Not possibleItem.AssetTypeID.ExactMatch(AssetTypeID)) Then
                            ' .. the possible item doesn't satisfy our request, check next possible
                            Continue For
                        Else
                            ' ... these optional parameters are supplied and match our request
                            ' ... return the supplied items that satisfy our requested items without needing to filter the cache items further
                            ' ... even if the cache item returned contains more rows than the item requested        
                            existingCacheItem = possibleItem
                            Exit For
                        End If

                    Else

                        ' ... max rows isn't applicable but optional parameters are still considered
                        If possibleItem.AssetModelID.HasValue AndAlso
                                (Not possibleItem.AssetModelID.ExactMatch(AssetModelID)) Then
                            ' ... this is a *more restrictive* cache item but doesn't satisfy our requirements, check next possible
                            Continue For
                        ElseIf possibleItem.ManufacturerID.HasValue AndAlso
                                    (Not possibleItem.ManufacturerID.ExactMatch(ManufacturerID)) Then
                            ' ... this is a *more restrictive* cache item but doesn't satisfy our requirements, check next possible
                            Continue For
                        ElseIf possibleItem.AssetTypeID.HasValue AndAlso
                                    (Not possibleItem.AssetTypeID.ExactMatch(AssetTypeID)) Then
                            ' ... this is a *more restrictive* cache item but doesn't satisfy our requirements, check next possible
                            Continue For
                        Else
                            ' ... these optional parameters are either not supplied or match our requirements
                            ' ... return the supplied items that satisfy our requested items which will require linq filtering
                            existingCacheItem = possibleItem
                            Exit For
                        End If

                    End If

                Next

                If existingCacheItem IsNot Nothing Then
                    ' we have a matching cache item...
                    thisItem = existingCacheItem
                End If

                ' Items are added to the collection here only after MasterData is set, so a cache
                ' hit skips the database block and goes straight to ApplyLinq.
                If thisItem.MasterData Is Nothing Then

                    ' add to the cache so subsequent requests are serialised
                    thisItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are read from per-procedure settings
                    ' on every miss, so a changed setting applies from the next fetch.
                    thisItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetManufacturerModel)
                    thisItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetManufacturerModel)
                    thisItem.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetManufacturerModel)

                    Dim sqlConnection As New Framework.Connection
                    Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand

                    Dim masterDA As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim masterDT As New DataTable

                    Dim id As Long = Date.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list kept
                    ' in Parameters and the set added to the command are separate instances
                    ' holding the same values.
                    thisItem.Parameters = thisItem.SQLParameters

                    Try

                        ' query the DB
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A False return is turned into an exception, so a failed connection takes
                        ' the same Finalise path as any other error and the item is not cached.
                        If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                                _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(sqlConnection.ConnectionError)
                        End If

                        sqlCmd = New Microsoft.Data.SqlClient.SqlCommand() With
                            {
                                .Connection = sqlConnection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = thisItem.QueryTimeout,
                                .CommandText = thisItem.ProcName
                            }
                        sqlCmd.Parameters.AddRange(thisItem.SQLParameters.ToArray())

                        masterDA.SelectCommand = sqlCmd
                        masterDT.BeginLoadData()
                        masterDA.Fill(masterDT)
                        masterDT.EndLoadData()

                        ' check if we've got max rows
                        If masterDT.Rows.Count > thisItem.MaxRows Then
                            ' When no limit is configured, the comparison above with a Nullable
                            ' MaxRows yields Nothing, which If treats as False, so the table is
                            ' kept whole. Example: with MaxRows 500, a result of 501 rows marks
                            ' the item and keeps the first 500 rows.
                            thisItem.IsMaxRows = True
                            masterDT = masterDT.AsEnumerable.Take(thisItem.MaxRows.Value).CopyToDataTable
                        End If

                        ' add the data to the cache item
                        thisItem.MasterData = masterDT

                        ' This line is reached only after Fill succeeded, so a failed query never
                        ' leaves an entry in the cache.
                        CacheItemList.Add(thisItem)

                        thisItem.Finalise(errLogID, id, Nothing, Nothing, Nothing, False)

                    Catch sqlExc As Microsoft.Data.SqlClient.SqlException
                        ' SQL errors and other errors go into different argument positions of
                        ' Finalise.
                        thisItem.Finalise(errLogID, id, Nothing, Nothing, sqlExc, False)

                    Catch ex As Exception
                        thisItem.Finalise(errLogID, id, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs on success and on failure, so the connection and adapter are always
                        ' released.
                        sqlConnection?.CloseConn()
                        sqlConnection.Dispose()
                        masterDA.Dispose()

                    End Try

                    ' did the query return any data?
                    If Not thisItem.Success Then
                        ' A failed fetch is returned as it stands, without filtering and without
                        ' the max-rows callback.
                        Return thisItem
                    End If

                End If

                ' Fires on cache hits as well as on fresh fetches, because IsMaxRows stays with
                ' the cached item.
                If thisItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(thisItem)
                End If

                ' ApplyLinq returns a new item with its own DataTable, so callers can change the
                ' result without touching the cached rows.
                Return thisItem.ApplyLinq(AssetModelID, ManufacturerID, AssetTypeID)

            Finally

                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Passes the three values to usp_SaveManufacturerModel and returns a ProcResult holding
        ''' the ManufacturerModelID that the procedure hands back; caught errors go to Finalise.
        ''' </summary>
        Public Function Save(
            ByVal AssetModelID As Nullable(Of Integer),
            ByVal ManufacturerID As Nullable(Of Integer),
            ByVal ManufacturerModelID As Nullable(Of Integer)
            ) As Framework.ProcResult

            Dim sqlParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim errLogID As String = Nothing

            ' activity tracking
            APSV.LastActivityDateTime = Date.Now

            Try

                sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
                sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
                ' InputOutput, so the value the procedure writes back can be read after
                ' ExecuteNonQuery.
                sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerModelID", SqlDbType.Int, ParameterDirection.InputOutput, ManufacturerModelID))

                Dim procResult As New Framework.ProcResult With
                    {
                        .ProcName = "usp_SaveManufacturerModel",
                        .RootName = "ManufacturerModel",
                        .Parameters = sqlParameters,
                        .ProcType = Enums.ProcType.SAVE
                    }

                APSV.ShowDALHourGlass?.Invoke()

                Dim sqlConnection As New Framework.Connection
                Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
                Dim id As Long = Date.Now.Ticks

                Try

                    If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                                  _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConnection.ConnectionError)
                    End If

                    sqlCmd = New Microsoft.Data.SqlClient.SqlCommand() With
                                {
                                    .Connection = sqlConnection.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveManufacturerModel),
                                    .CommandText = procResult.ProcName
                                }
                    sqlCmd.Parameters.AddRange(sqlParameters.ToArray())

                    sqlCmd.ExecuteNonQuery()

                    ' we could use multiple pk's so need to check for none, one, many...
                    If sqlCmd.Parameters("@ManufacturerModelID").Value Is DBNull.Value Then
                        ' at present we expect only one result so we error on no records returned
                        Throw New Exception("No value was returned for ManufacturerModelID")
                    Else
                        ' The lookup uses the @-prefixed name, so it depends on CreateParameter
                        ' naming the parameter that way. A DBNull value raises above and ends in
                        ' the general Catch. DirectCast unboxes the returned Integer into a
                        ' Nullable.
                        procResult.ReturnValue = DirectCast(sqlCmd.Parameters("@ManufacturerModelID").Value, Nullable(Of Integer))
                    End If

                    procResult.Finalise(errLogID, id, Nothing, Nothing, Nothing, False)

                Catch sqlExc As Microsoft.Data.SqlClient.SqlException
                    procResult.Finalise(errLogID, id, Nothing, Nothing, sqlExc, False)

                Catch ex As Exception
                    procResult.Finalise(errLogID, id, Nothing, ex, Nothing, False)

                Finally

                    ' The related caches are cleared inside Finally, so they are emptied even when
                    ' the save fails.
                    CacheExpiry.ExpireSaveRelatedCache()
                    sqlConnection?.CloseConn()
                    sqlConnection.Dispose()

                End Try

                ' Returned on success and on failure, so callers must inspect the ProcResult.
                Return procResult

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Calls usp_DeleteManufacturerModel for one key and reads no output value back.
        ''' </summary>
        Public Function Delete(
            ByVal ManufacturerModelID As Nullable(Of Integer)
            ) As Framework.ProcResult

            Dim sqlParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim errLogID As String = Nothing

            ' activity tracking
            APSV.LastActivityDateTime = Date.Now

            Try

                sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerModelID", SqlDbType.Int, ParameterDirection.Input, ManufacturerModelID))

                Dim procResult As New Framework.ProcResult With
                    {
                        .ProcName = "usp_DeleteManufacturerModel",
                        .RootName = "ManufacturerModel",
                        .Parameters = sqlParameters,
                        .ProcType = Enums.ProcType.DELETE
                    }

                APSV.ShowDALHourGlass?.Invoke()

                Dim sqlConnection As New Framework.Connection
                Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
                Dim id As Long = Date.Now.Ticks

                Try

                    If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                                  _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConnection.ConnectionError)
                    End If

                    sqlCmd = New Microsoft.Data.SqlClient.SqlCommand() With
                                {
                                    .Connection = sqlConnection.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteManufacturerModel),
                                    .CommandText = procResult.ProcName
                                }
                    sqlCmd.Parameters.AddRange(sqlParameters.ToArray())

                    sqlCmd.ExecuteNonQuery()
                    procResult.Finalise(errLogID, id, Nothing, Nothing, Nothing, False)

                Catch sqlExc As Microsoft.Data.SqlClient.SqlException
                    procResult.Finalise(errLogID, id, Nothing, Nothing, sqlExc, False)

                Catch ex As Exception
                    procResult.Finalise(errLogID, id, Nothing, ex, Nothing, False)

                Finally

                    ' As in Save, the related caches are cleared whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    sqlConnection?.CloseConn()
                    sqlConnection.Dispose()

                End Try

                Return procResult

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
