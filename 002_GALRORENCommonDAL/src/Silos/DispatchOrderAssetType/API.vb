' Serves rows from the usp_GetDispatchOrderAssetType procedure through an in-memory cache keyed by
' an optional DispatchOrderAssetTypeID, and runs the save and delete procedures for the same
' record. Get first drops expired cache items, then reuses a matching cached item, and only
' queries the database when none matches, truncating oversized results to the configured maximum
' row count before caching them. Save and Delete report their outcome through a ProcResult instead
' of throwing. After every save or delete attempt, CacheExpiry empties both this cache and the
' DispatchOrderAssetType_List cache held on APSV.DataLayer, so the next Get reads fresh data.
Option Explicit On
Option Strict On
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.DispatchOrderAssetType
    ''' <summary>
    ''' Direct methods for data control
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Supplies server, database and login for every connection opened by Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' is the cached data collection
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DispatchOrderAssetType"
        ''' <summary>
        ''' returns whether a cache object with object ID = id exists and is fresh
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this ID, so a duplicated ID also
                ' reports false; IDs come from Date.Now.Ticks when an item is loaded.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        ''' <summary>
        ''' constructor
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' initialize criteria for the procedure
        ''' </summary>
        Public Function [Get](Optional ByVal DispatchOrderAssetTypeID As Integer? = Nothing) As CacheItem
            ' A new item has no MasterData, so if the cache search below finds nothing, the
            ' MasterData check sends this request to the database.
            Dim result As New CacheItem(DispatchOrderAssetTypeID) With {.ProcName = "usp_GetDispatchOrderAssetType", .RootName = "DispatchOrderAssetType", .RootDisplayName = "DispatchOrderAssetType"}
            Dim returnValue As String = Nothing

            ' Stamped before any work, so even failed calls count as activity.
            APSV.LastActivityDateTime = Date.Now

            Try

                '----------------------------------------------------------------
                ' Remove all items from the cache whose cache duration has expired
                '----------------------------------------------------------------

                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The upper bound is read once, so each item present at the start is taken
                    ' once; only unexpired ones go back in, and an item is lost from the cache if
                    ' TryTake fails.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                '----------------------------------------------------------------
                ' Decide whether to use the cache or the database
                '----------------------------------------------------------------
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Searched newest-expiry first; both branches apply the same ExactMatch test
                    ' on the ID, so a truncated item is reused under the same rule as a complete
                    ' one.
                    If item.IsMaxRows Then
                        '- if we need a different parameter-set then skip this item
                        If Not GeneralHelpers.ExactMatch(item.DispatchOrderAssetTypeID, DispatchOrderAssetTypeID) Then Continue For
                        ' The cached instance itself is returned to the caller, not a copy.
                        result = item
                        Exit For
                    Else
                        '- if this item fits all our criteria then we can use it
                        If GeneralHelpers.ExactMatch(item.DispatchOrderAssetTypeID, DispatchOrderAssetTypeID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' Still Nothing only when no cached item matched, so the database is queried only
                ' on a cache miss.
                If result.MasterData Is Nothing Then
                    ' The tick count becomes the ID that CacheExists looks up.
                    result.CacheItemID = Date.Now.Ticks
                    '- get generic query data
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrderAssetType)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrderAssetType)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrderAssetType)

                    '- get data from procedure query
                    Dim c As New Framework.Connection()
                    Dim comm As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable()
                    Dim startdatetime As Long = Date.Now.Ticks
                    result.Parameters = result.SQLParameters

                    Try
                        ' Shown only around database work; the outer Finally hides it on every
                        ' exit path, including cache hits and early returns.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure by return value, so this turns it into an
                        ' exception that the general catch records with the connection error text.
                        If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

                        comm = New SqlClient.SqlCommand With {.Connection = c.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        comm.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = comm

                        ' Load mode suspends notifications and index upkeep while Fill adds rows,
                        ' then EndLoadData restores them.
                        dt.BeginLoadData()

                        da.Fill(dt)

                        dt.EndLoadData()

                        ' MaxRows is nullable; when it is Nothing the comparison yields Nothing
                        ' and no truncation happens. With 120 rows and MaxRows 100, only the first
                        ' 100 rows are kept and IsMaxRows is set.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' Only a successful fill reaches this line, so failed queries are never
                        ' cached.
                        CacheItemList.Add(result)
                        result.Finalise(returnValue, startdatetime, Nothing, Nothing)
                    Catch ex0 As SqlClient.SqlException
                        ' Failures are recorded on the result instead of propagating, and the item
                        ' stays out of the cache.
                        result.Finalise(returnValue, startdatetime, Nothing, Nothing, ex0)
                    Catch ex As Exception
                        result.Finalise(returnValue, startdatetime, Nothing, ex)
                    Finally
                        ' Runs whether or not the fill succeeded, releasing the connection and
                        ' adapter.
                        If c IsNot Nothing Then c.CloseConn()
                        c.Dispose()
                        If da IsNot Nothing Then da.Dispose()
                    End Try
                    ' A failed result skips the max-rows handler and goes straight back to the
                    ' caller.
                    If Not result.Success Then Return result
                End If

                ' Fires for freshly truncated results and for truncated items reused from the
                ' cache alike.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

                Return result
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Save the DispatchOrderAssetType record
        ''' </summary>
        ''' <returns>ProcResult object detailing the outcome of the procedure.</returns>
        Public Function Save(AssetModelID As Integer?, AssetTypeID As Integer?, DispatchOrderAssetTypeID As Integer?, DispatchOrderID As Integer?, MaxAssetCount As Integer?) As Framework.ProcResult
            Dim pl As New List(Of SqlClient.SqlParameter)
            Dim returnValue As String = Nothing
            Dim result As Framework.ProcResult

            APSV.LastActivityDateTime = Date.Now

            Try
                '-------------------------------------------------------------
                ' Construct the params list and result object
                '-------------------------------------------------------------
                pl.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
                pl.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                ' Input-output, so the procedure's value for this ID is read back after execution
                ' and becomes ReturnValue.
                pl.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderAssetTypeID", SqlDbType.Int, ParameterDirection.InputOutput, DispatchOrderAssetTypeID))
                pl.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
                pl.Add(Helpers.ParameterHelper.CreateParameter("MaxAssetCount", SqlDbType.Int, ParameterDirection.Input, MaxAssetCount))
                ' The parameter list is attached to the result so the outcome carries the values
                ' sent.
                result = New Framework.ProcResult With {.ProcName = "usp_SaveDispatchOrderAssetType", .RootName = "DispatchOrderAssetType", .Parameters = pl, .ProcType = Constants.Enums.ProcType.SAVE}

                ' The hourglass appears before the connection opens; the outer Finally hides it.
                APSV.ShowDALHourGlass?.Invoke()
                Dim c As New Framework.Connection()
                Dim comm As SqlClient.SqlCommand
                Dim startdatetime As Long = Date.Now.Ticks

                Try
                    If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)
                    ' The timeout is looked up per call from the save procedure's own settings
                    ' rather than the read procedure's.
                    comm = New SqlClient.SqlCommand With {.Connection = c.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDispatchOrderAssetType), .CommandText = result.ProcName}
                    comm.Parameters.AddRange(pl.ToArray)

                    comm.ExecuteNonQuery()
                    ' A DBNull output means the procedure gave back no ID; this is thrown so the
                    ' catch below marks the save as failed.
                    If comm.Parameters("@DispatchOrderAssetTypeID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for DispatchOrderAssetTypeID")
                    Else
                        ' The boxed integer output unboxes directly to a nullable integer.
                        result.ReturnValue = DirectCast(comm.Parameters("@DispatchOrderAssetTypeID").Value, Integer?)
                    End If

                    result.Finalise(returnValue, startdatetime)
                Catch ex0 As SqlClient.SqlException
                    result.Finalise(returnValue, startdatetime, Nothing, Nothing, ex0)
                Catch ex As Exception
                    result.Finalise(returnValue, startdatetime, Nothing, ex)
                Finally
                    ' Runs in Finally, so both related caches are emptied even when the save
                    ' fails.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If c IsNot Nothing Then c.CloseConn()
                    c.Dispose()
                End Try

                ' Returned in every case; callers must check the result rather than catch
                ' exceptions.
                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Delete one DispatchOrderAssetType record
        ''' </summary>
        ''' <param name="DispatchOrderAssetTypeID">Unique record identifier</param>
        ''' <returns>ProcResult object detailing the outcome of the procedure.</returns>
        Public Function Delete(DispatchOrderAssetTypeID As Integer?) As Framework.ProcResult
            Dim pl As New List(Of SqlClient.SqlParameter)
            Dim returnValue As String = Nothing
            Dim result As Framework.ProcResult

            APSV.LastActivityDateTime = Date.Now

            Try

                '-------------------------------------------------------------
                ' Construct the params list and result object
                '-------------------------------------------------------------
                pl.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderAssetTypeID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderAssetTypeID))
                ' Only the ID is sent, as plain input; no value is read back from the delete
                ' procedure.
                result = New Framework.ProcResult With {.ProcName = "usp_DeleteDispatchOrderAssetType", .RootName = "DispatchOrderAssetType", .Parameters = pl, .ProcType = Constants.Enums.ProcType.DELETE}

                APSV.ShowDALHourGlass?.Invoke()

                Dim c As New Framework.Connection()
                Dim comm As SqlClient.SqlCommand
                Dim startdatetime As Long = Date.Now.Ticks

                Try
                    If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)

                    comm = New SqlClient.SqlCommand With {.Connection = c.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDispatchOrderAssetType), .CommandText = result.ProcName}
                    comm.Parameters.AddRange(pl.ToArray)

                    ' Success depends only on the procedure completing; the number of rows
                    ' affected is not checked.
                    comm.ExecuteNonQuery()
                    result.Finalise(returnValue, startdatetime)
                Catch ex0 As SqlClient.SqlException
                    result.Finalise(returnValue, startdatetime, Nothing, Nothing, ex0)
                Catch ex As Exception
                    result.Finalise(returnValue, startdatetime, Nothing, ex)
                Finally
                    ' As with Save, caches are cleared whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If c IsNot Nothing Then c.CloseConn()
                    c.Dispose()
                End Try

                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Expire other related cache objects when the DAL records are changed
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears through the shared APSV.DataLayer instances, so only the API instances registered
        ''' there lose their cached items.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears the same two caches as a save, since either change can alter both the
        ''' single-record and list results.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
            APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
