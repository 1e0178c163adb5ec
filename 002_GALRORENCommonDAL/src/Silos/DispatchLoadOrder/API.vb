Imports GALROREN.Common.DAL.Attributes
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Methodology.AppTokens

Namespace Silos.DispatchLoadOrder

    ''' <summary>
    ''' Data access for dispatch load orders. Reads go through the in-memory cache below; Save and
    ''' Delete call stored procedures and then clear every related cache.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DispatchLoadOrder"

        ''' <summary>
        ''' True only when exactly one cached item has this ID. If two items share an ID, this
        ''' returns False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ' NOTE: This Cache CAN BE EXPIRED using the CacheExpiry class!
        ' Perform cache checks first for any existing record.
        Public Function [Get](Optional DispatchLoadID As Int32? = Nothing, Optional DispatchOrderID As Int32? = Nothing) As CacheItem

            ' Create a new cache item
            Dim newcacheItem As New CacheItem(DispatchLoadID, DispatchOrderID) With {
                .ProcName = "usp_GetDispatchLoadOrder",
                .RootName = "DispatchLoadOrder",
                .RootDisplayName = "DispatchLoadOrder"
            }

            Dim sqlError As String = Nothing

            ' Update last activity
            APSV.LastActivityDateTime = Date.Now

            ' This Finally runs on every exit, including the early return after a failed load and
            ' the cache-hit path.
            Try

                ' Perform some general cache expiry work
                For i As Integer = 1 To CacheItemList.Count
                    Dim c As CacheItem = Nothing
                    If CacheItemList.TryTake(c) AndAlso Date.Compare(c.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(c)
                Next

                ' First, try to return an existing cached dataset, if caching has been specified
                ' If MaxRows has been exceeded, we flag this up by initially returning the maximum dataset, setting the IsMaxRows property to TRUE, 
                ' and expecting that the consumer may configure and apply a Linq filter, if it is enabled, to truncate the rows to the required number,
                ' set the IsMaxRows property back to FALSE.
                For Each c In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Items are visited newest expiry first, so the most recently loaded match
                    ' wins. A truncated (max-rows) item may be missing rows, so it is reused only
                    ' when both keys match the request.
                    If c.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(c.DispatchLoadID, DispatchLoadID) AndAlso GeneralHelpers.ExactMatch(c.DispatchOrderID, DispatchOrderID) Then
                            newcacheItem = c
                            ' As soon as we have a match based upon parameters provided, break from the loop, as we no longer need to deal with non-max-rows requests
                            Exit For
                        End If
                    Else
                        ' A cached item with no key was loaded without that filter, and the code
                        ' treats it as covering any requested value. For example, an item cached
                        ' for (Nothing, Nothing) answers Get(5, Nothing), and ApplyLinq narrows
                        ' the rows.
                        If c.DispatchLoadID Is Nothing OrElse GeneralHelpers.ExactMatch(c.DispatchLoadID, DispatchLoadID) Then
                            If c.DispatchOrderID Is Nothing OrElse GeneralHelpers.ExactMatch(c.DispatchOrderID, DispatchOrderID) Then
                                ' Break from the loop if we have a match; we do not need to get the database version
                                newcacheItem = c
                                Exit For
                            End If
                        End If
                    End If

                Next

                ' If no cached dataset is available, set one up and get the database version
                If newcacheItem.MasterData Is Nothing Then
                    ' The ID is the current tick count, in 100 ns units. Two misses within the
                    ' same tick get the same ID, and CacheExists then returns False for that ID.
                    newcacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are read again on every miss, so changed
                    ' settings apply to the next database load.
                    newcacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetDispatchLoadOrder)
                    newcacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetDispatchLoadOrder)
                    newcacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetDispatchLoadOrder)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim tbl As New DataTable

                    ' Store a reference to the SQL start time...
                    Dim sqlStartTime As Long = Date.Now.Ticks

                    ' Add parameters to the newCacheItem that are held
                    newcacheItem.Parameters = newcacheItem.SQLParameters

                    ' Failures are recorded on the item through Finalise instead of being thrown.
                    ' Callers must check Success.
                    Try

                        ' Show hour glass with supplied message
                        APSV.ShowDALHourGlass?.Invoke()
                        ' OpenConn reports failure by returning False, so throwing here sends
                        ' ConnectionError into the general catch and onto the item.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlCommand() With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = newcacheItem.QueryTimeout,
                            .CommandText = newcacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(newcacheItem.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        ' Notifications, index maintenance and constraints are suspended during
                        ' the fill. EndLoadData turns them back on and can throw if a loaded row
                        ' breaks a constraint.
                        tbl.BeginLoadData()
                        da.Fill(tbl)
                        tbl.EndLoadData()

                        ' Does the resultset exceed MaxRows? If so, set the MaxRows flag and assign only that many rows
                        If tbl.Rows.Count > newcacheItem.MaxRows Then
                            ' The flag stays set on the cached item, so later matching hits also
                            ' trigger the max-rows callback.
                            newcacheItem.IsMaxRows = True
                            ' Keeps the first MaxRows rows in the order the procedure returned
                            ' them. For example, MaxRows 500 and 730 rows gives 500 rows. If
                            ' MaxRows is 0 or less, Take yields no rows and CopyToDataTable
                            ' throws, which lands in the catch.
                            tbl = tbl.AsEnumerable().Take(newcacheItem.MaxRows).CopyToDataTable()
                        End If

                        ' The item is cached only after a successful fill. A failed load leaves
                        ' MasterData as Nothing and is not added.
                        newcacheItem.MasterData = tbl

                        ' Cache the existing record. At this point SQLParameter records are the only ones present, hence no need to filter anything.
                        CacheItemList.Add(newcacheItem)

                        ' Assign values to successful read
                        newcacheItem.Finalise(sqlError, sqlStartTime, Nothing, Nothing, Nothing, False)

                    Catch sex As SqlException
                        ' A SqlException is passed in its own argument, apart from other
                        ' exceptions.
                        newcacheItem.Finalise(sqlError, sqlStartTime, Nothing, Nothing, sex, False)

                    Catch ex As Exception
                        newcacheItem.Finalise(sqlError, sqlStartTime, Nothing, ex, Nothing, False)

                    Finally
                        ' Perform conn close, cmd disposal etc.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' On failure, return before ApplyLinq and the max-rows callback run. The outer
                    ' Finally still hides the hour glass.
                    If Not newcacheItem.Success Then Return newcacheItem
                End If

                ' If a "Max Rows" record is requested, we now provide a callback event to the consuming client's APSV logic...
                If newcacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newcacheItem)

                ' Return the result
                Return newcacheItem.ApplyLinq(DispatchLoadID, DispatchOrderID)

            Finally
                ' On a cache hit, this runs without a matching show call, so the handler must
                ' accept that.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Inserts or updates one load-order link and returns the ID the procedure writes back.
        ''' </summary>
        Public Function Save(DispatchLoadID As Int32?, DispatchLoadOrderID As Int32?, DispatchOrderID As Int32?, TransportCost As System.Decimal?) As ProcResult

            ' Create record to hold the SQL parameters. This means we do not need to create them twice.
            Dim prms As New List(Of SqlParameter)

            Dim sqlError As String = Nothing

            ' Update last activity
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Add Parameters to params list
                prms.Add(ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID))
                ' InputOutput, so the procedure can write the row ID back to this parameter. It is
                ' read after execution.
                prms.Add(ParameterHelper.CreateParameter("DispatchLoadOrderID", SqlDbType.Int, ParameterDirection.InputOutput, DispatchLoadOrderID))
                prms.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
                prms.Add(ParameterHelper.CreateParameter("TransportCost", SqlDbType.Money, ParameterDirection.Input, TransportCost))

                ' Setup the result
                Dim ret As New ProcResult With {
                    .ProcName = "usp_SaveDispatchLoadOrder",
                    .RootName = "DispatchLoadOrder",
                    .Parameters = prms,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Show hour glass with supplied message
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand

                ' Store a reference to the SQL start time...
                Dim sqlStartTime As Long = Date.Now.Ticks

                ' The cache clearing in this Finally runs even when the save fails or the
                ' connection never opens. The next reads of the related silos therefore always go
                ' to the database.
                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveDispatchLoadOrder),
                        .CommandText = ret.ProcName
                    }

                    cmd.Parameters.AddRange(prms.ToArray)
                    cmd.ExecuteNonQuery()

                    ' DirectCast cannot convert DBNull to Int32?, so this check gives a clear
                    ' message instead of an InvalidCastException.
                    If cmd.Parameters("@DispatchLoadOrderID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DispatchLoadOrderID")
                    ret.ReturnValue = DirectCast(cmd.Parameters("@DispatchLoadOrderID").Value, Int32?)

                    ' Assign values to successful save operation
                    ret.Finalise(sqlError, sqlStartTime, Nothing, Nothing, Nothing, False)

                Catch sex As SqlException
                    ret.Finalise(sqlError, sqlStartTime, Nothing, Nothing, sex, False)

                Catch ex As Exception
                    ret.Finalise(sqlError, sqlStartTime, Nothing, ex, Nothing, False)

                Finally
                    ' Expire cache items that might be affected by the Save operation
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' Perform conn close, cmd disposal etc.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                ' The outer Finally hides the hour glass after the result is returned.
                Return ret

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one load-order link. No output parameter is read, so success means only that no
        ''' exception was raised.
        ''' </summary>
        Public Function Delete(DispatchLoadOrderID As Int32?) As ProcResult

            ' Create record to hold the SQL parameters. This means we do not need to create them twice.
            Dim prms As New List(Of SqlParameter)

            Dim sqlError As String = Nothing

            ' Update last activity
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Add Parameters to params list
                prms.Add(ParameterHelper.CreateParameter("DispatchLoadOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadOrderID))

                ' Setup the result
                Dim ret As New ProcResult With {
                    .ProcName = "usp_DeleteDispatchLoadOrder",
                    .RootName = "DispatchLoadOrder",
                    .Parameters = prms,
                    .ProcType = Enums.ProcType.DELETE
                }

                ' Show hour glass with supplied message
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand

                ' Store a reference to the SQL start time...
                Dim sqlStartTime As Long = Date.Now.Ticks

                ' As in Save, the related caches are cleared in Finally whether or not the delete
                ' succeeds.
                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteDispatchLoadOrder),
                        .CommandText = ret.ProcName
                    }

                    cmd.Parameters.AddRange(prms.ToArray)
                    ' The affected-row count is not read. Deleting an ID that matches no row is
                    ' not treated as a failure here.
                    cmd.ExecuteNonQuery()

                    ' Assign values to successful delete operation
                    ret.Finalise(sqlError, sqlStartTime, Nothing, Nothing, Nothing, False)

                Catch sex As SqlException
                    ret.Finalise(sqlError, sqlStartTime, Nothing, Nothing, sex, False)

                Catch ex As Exception
                    ret.Finalise(sqlError, sqlStartTime, Nothing, ex, Nothing, False)

                Finally
                    ' Expire cache items that might be affected by the Delete operation
                    CacheExpiry.ExpireDeleteRelatedCache()
                    ' Perform conn close, cmd disposal etc.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return ret

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
