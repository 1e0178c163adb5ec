' Reads, saves and deletes DBUserRole records through stored procedures, and keeps recent read
' results in an in-memory cache. Get first drops expired cache entries, then looks for a cached
' result whose filters cover the request; only on a miss does it run the query, cap the rows at
' MaxRows and store the result. Whatever the source, the rows are narrowed to the requested
' filters before they are returned. Save and Delete run their procedures and then expire related
' caches whether or not the call succeeded. Every public method updates APSV.LastActivityDateTime
' and hides the DAL hourglass on exit.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.DBUserRole
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cached read results for this silo, shared by every Get call on this instance; an item is
    ''' added only after its query has filled MasterData.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRole"

    ''' <summary>
    ''' True when exactly one cached item carries this CacheItemID, the tick value stamped on the
    ''' item when it was fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional IsNotSystem As Boolean = False, Optional UserRoleID As Integer? = Nothing, Optional IsNotAdmin As Boolean = False) As CacheItem

        ' Starts as an uncached request carrying the caller's filters; it is replaced by a cached
        ' item on a hit, or filled from the database when MasterData is still Nothing.
        Dim retObj As New CacheItem(IsNotSystem, UserRoleID, IsNotAdmin)
             
        retObj.ProcName = "usp_Permissions_GetDBUserRole"
        retObj.RootName = "DBUserRole"
        retObj.RootDisplayName = "DBUserRole"

        Dim callStack As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        Try

            ' Purge pass over a snapshot of the count: each item is taken out and put back only if
            ' it has not expired, so expired entries drop out and live ones keep their relative
            ' order.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)  'Only most recently created item (to apply method-specific filtriation (below))
                ' A truncated result lacks rows beyond MaxRows, so narrowing it again could give
                ' wrong answers; it is reused only when all three filters are identical.
                If item.IsMaxRows Then 'Exact match only
                    If Not (GeneralHelpers.ExactMatch(item.IsNotSystem, IsNotSystem) AndAlso
                            GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) AndAlso
                            GeneralHelpers.ExactMatch(item.IsNotAdmin, IsNotAdmin)) Then Continue For

                    retObj = item
                    Exit For
                End If

                ' A complete result can serve a narrower request because ApplyLinq filters it
                ' later. A False, Nothing or equal cached filter is accepted. For example, an item
                ' cached with IsNotSystem False and UserRoleID Nothing serves a request for
                ' IsNotSystem True and UserRoleID 5.
                If item.IsNotSystem AndAlso item.IsNotSystem <> IsNotSystem Then Continue For
                If item.UserRoleID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then Continue For
                If item.IsNotAdmin AndAlso item.IsNotAdmin <> IsNotAdmin Then Continue For

                retObj = item
                Exit For
            Next


            If retObj.MasterData Is Nothing Then
                ' The fetch time in ticks becomes the item's ID, which the CacheExists indexer
                ' looks up.
                retObj.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap all come from the per-procedure settings
                ' held by DataLayer.
                retObj.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_GetDBUserRole)
                retObj.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_Permissions_GetDBUserRole)
                retObj.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_Permissions_GetDBUserRole)

                Dim conn As New Framework.Connection
                Dim comm As SqlClient.SqlCommand
                Dim adaptor As New SqlClient.SqlDataAdapter
                Dim datatable As New Data.DataTable

                Dim cacheSW As Long = Date.Now.Ticks

                retObj.Parameters = retObj.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    comm = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                          .CommandType = CommandType.StoredProcedure,
                                                          .CommandTimeout = retObj.QueryTimeout,
                                                          .CommandText = retObj.ProcName}

                    comm.Parameters.AddRange(retObj.SQLParameters.ToArray)

                    adaptor.SelectCommand = comm
                    datatable.BeginLoadData()
                    adaptor.Fill(datatable)
                    datatable.EndLoadData()

                    Dim rowCount As Integer = datatable.Rows.Count
                    ' Example: with MaxRows 500 and 620 returned rows, only the first 500 are kept
                    ' and IsMaxRows is set. If MaxRows is Nothing, the nullable comparison is not
                    ' True, so no rows are cut.
                    If rowCount > retObj.MaxRows Then
                        retObj.IsMaxRows = True
                        datatable = datatable.AsEnumerable.Take(retObj.MaxRows.Value).CopyToDataTable
                    End If

                    retObj.MasterData = datatable

                    ' The item is cached only after the query has succeeded, because an exception
                    ' skips this line. A failed fetch is therefore never reused.
                    CacheItemList.Add(retObj)
                    retObj.Finalise(callStack, cacheSW)
                Catch sqlex As SqlClient.SqlException
                    retObj.Finalise(callStack, cacheSW, , , sqlex)
                Catch ex As Exception
                    retObj.Finalise(callStack, cacheSW, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adaptor.Dispose()
                End Try
                ' A failed fetch goes back unfiltered and skips the max-rows handler; the outer
                ' Finally still hides the hourglass.
                If Not retObj.Success Then Return retObj
            End If

            ' This runs for both fresh and cached truncated results, so the handler learns about
            ' the cap on every call that returns capped data.
            If retObj.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(retObj)

            ' Narrows the complete or cached rows to exactly what this call asked for.
            Return retObj.ApplyLinq(IsNotSystem, UserRoleID, IsNotAdmin)

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    Public Function Save(UserRoleID As Integer?, UserRoleName As String, IsWebUser As Boolean, IsWebServiceUser As Boolean, IsWindowsUser As Boolean, UserRoleTypeID As Integer?) As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlClient.SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try
            ' UserRoleID is InputOutput, so the procedure's value is read back into ReturnValue
            ' after the call.
            args.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleID))
            args.Add(Helpers.ParameterHelper.CreateParameter("UserRoleName", SqlDbType.VarChar, ParameterDirection.Input, UserRoleName))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsWebUser", SqlDbType.Bit, ParameterDirection.Input, IsWebUser))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsWebServiceUser", SqlDbType.Bit, ParameterDirection.Input, IsWebServiceUser))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsWindowsUser", SqlDbType.Bit, ParameterDirection.Input, IsWindowsUser))
            args.Add(Helpers.ParameterHelper.CreateParameter("UserRoleTypeID", SqlDbType.Int, ParameterDirection.Input, UserRoleTypeID))

            Dim r As New ProcResult With {.ProcName = "usp_Permissions_SaveDBUserRole",
                                          .RootName = "DBUserRole",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            Dim comm As SqlClient.SqlCommand
            cacheSW = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                      .CommandType = CommandType.StoredProcedure,
                                                      .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_SaveDBUserRole),
                                                      .CommandText = r.ProcName}
                comm.Parameters.AddRange(args.ToArray)

                comm.ExecuteNonQuery()

                ' A missing output ID raises an exception, which the Catch below turns into a
                ' failed result.
                If comm.Parameters("@UserRoleID").Value Is DBNull.Value Then Throw New Exception("No value was returned for UserRoleID")

                r.ReturnValue = comm.Parameters("@UserRoleID").Value

                ' Outside the web context, this records a cache expiry through DBWebCacheExpiry
                ' with a fixed number.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16079)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlClient.SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                ' Related caches are expired even when the save failed, because this runs in the
                ' Finally block.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return r

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    Public Function Delete(UserRoleID As Integer?) As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlClient.SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try
            ' Here UserRoleID is input only; the delete returns no value, so success is judged
            ' only by the absence of an exception.
            args.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))

            Dim r As New ProcResult With {.ProcName = "usp_Permissions_DeleteDBUserRole",
                                          .RootName = "DBUserRole",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            cacheSW = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim comm As New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                           .CommandType = CommandType.StoredProcedure,
                                                           .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_DeleteDBUserRole),
                                                           .CommandText = r.ProcName}
                comm.Parameters.AddRange(args.ToArray)

                comm.ExecuteNonQuery()

                ' Outside the web context, this records a cache expiry through DBWebCacheExpiry
                ' with a fixed number.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16050)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlClient.SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                ' Runs on both success and failure, so no cached data survives an attempted
                ' delete.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return r

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function


End Class
End Namespace
