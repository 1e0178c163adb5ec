' Reads and saves DBUserRoleSecurity records through two stored procedures, keeping loaded results
' in a cache held by each instance. Get first drops expired entries, then reuses a cached entry
' whose UserRoleSecurityID matches, and calls the database only when none is found, capping the
' rows and caching the new result. Save runs the save procedure, reads the ID back from an
' InputOutput parameter and then expires save-related cache. Both methods stamp
' APSV.LastActivityDateTime and call the hide-hourglass callback on every exit, and database
' failures are recorded on the result through Finalise rather than thrown to the caller.
Option Strict On
Option Explicit On
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUserRoleSecurity

    Public Class API
        ''' <summary>
        ''' Supplies server, database and login for every connection that Get and Save open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Holds the loaded results; Get rotates entries with TryTake and Add, so no index access
        ''' is needed.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserRoleSecurity"


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' True only when exactly one cached item carries this ID, so both zero and duplicate
        ''' matches give False; IDs are the tick values that Get assigns.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' Returns either a cached item or a freshly loaded one; callers must check Success,
        ''' because load errors are stored on the item instead of being thrown.
        ''' </summary>
        Public Function [Get](Optional UserRoleSecurityID? As Integer = Nothing) As CacheItem

            ' Used as the result only when no cached entry matches; a cache hit replaces it.
            Dim item As New CacheItem(UserRoleSecurityID) With {
                .ProcName = "usp_Permissions_GetDBUserRoleSecurity",
                .RootName = "DBUserRoleSecurity",
                .RootDisplayName = "DBUserRoleSecurity"
            }
            Dim sError As String = Nothing

            APSV.LastActivityDateTime = Date.Now()
            Try

                ' remove expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs for the count taken at the start, so each entry is taken once
                    ' and only unexpired ones are re-added; with 3 entries where the middle one
                    ' has expired, 2 remain afterwards.
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' if in cache & not expired then use cache
                For Each cachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

                    ' first make sure the cacheitem is of the same type as the item we're wanting (on maxrows)
                    If cachedItem.IsMaxRows Then
                        ' Entries are visited latest expiry first, so among several matching
                        ' entries the one that stays valid longest is reused.
                        If Not GeneralHelpers.ExactMatch(cachedItem.UserRoleSecurityID, UserRoleSecurityID) Then
                            Continue For
                        End If

                        ' we have a cache item of the right 'type'
                        item = cachedItem
                        Exit For
                    End If

                    ' is the cache item for the exact params we're wanting
                    If Not GeneralHelpers.ExactMatch(cachedItem.UserRoleSecurityID, UserRoleSecurityID) Then
                        Continue For
                    End If

                    ' we have a cache item for the exact params
                    item = cachedItem
                    Exit For
                Next

                ' A cached item always has MasterData set before it is added, so Nothing here
                ' means no cache hit and a database load is needed.
                If item.MasterData Is Nothing Then

                    ' The tick count becomes the ID that CacheExists looks up.
                    item.CacheItemID = Date.Now.Ticks

                    ' get cache settings
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)
                    ' Timeout, expiry and row cap all come from DataLayer settings keyed by this
                    ' procedure.
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_Permissions_GetDBUserRoleSecurity)

                    ' we need to load this item
                    Dim objConn As New Connection()
                    Dim objComm As SqlCommand
                    Dim objDataAdapter As New SqlDataAdapter
                    Dim objDataTable As New DataTable
                    Dim lngStart As Long = Date.Now.Ticks

                    ' Keeps the parameter list on the item so the result records what was queried.
                    item.Parameters = item.SQLParameters

                    Try

                        ' The hourglass is shown only on the database path, but it is hidden in
                        ' the outer Finally on every path.
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not objConn.OpenConn _
                            (
                                _appDbCredentials.Server,
                                _appDbCredentials.Database,
                                _appDbCredentials.UserName,
                                _appDbCredentials.Password
                            ) _
                        Then Throw New Exception(objConn.ConnectionError)

                        objComm = New SqlCommand With {
                            .Connection = objConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        objComm.Parameters.AddRange(item.SQLParameters.ToArray)
                        objDataAdapter.SelectCommand = objComm

                        objDataTable.BeginLoadData()
                        objDataAdapter.Fill(objDataTable)
                        objDataTable.EndLoadData()

                        ' if there's maxRows, check we don't exceed this - to minimise processing and memory issues
                        If objDataTable.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            ' Keeps only the first MaxRows rows; with MaxRows 500 and 620 rows
                            ' returned, 500 are kept and IsMaxRows is set. When MaxRows is Nothing
                            ' the comparison is not True, so nothing is trimmed.
                            objDataTable = objDataTable.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                        End If

                        item.MasterData = objDataTable

                        ' Only a load that reaches this point is cached; on an exception the item
                        ' is finalised with the error and never added.
                        CacheItemList.Add(item)

                        item.Finalise(sError, lngStart)

                    Catch SQLex As SqlException

                        ' Exit Try moves straight to the Finally, so the connection and adapter
                        ' are still released before the Success check below.
                        item.Finalise(sError, lngStart, Nothing, Nothing, SQLex)
                        Exit Try

                    Catch ex As Exception

                        item.Finalise(sError, lngStart, Nothing, ex, Nothing)
                        Exit Try

                    Finally

                        objConn?.CloseConn()
                        objConn.Dispose()
                        objDataAdapter.Dispose()

                    End Try

                    ' any error then drop out
                    If Not item.Success Then Return item

                End If

                ' Fires for cached and fresh capped results alike, so the handler is told each
                ' time a truncated result is returned.
                If item.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(item)
                End If

                Return item

            Finally
                ' Runs on every return, including cache hits and early error returns.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


        ''' <summary>
        ''' Returns a ProcResult whose ReturnValue holds the saved UserRoleSecurityID when the call
        ''' succeeds.
        ''' </summary>
        Public Function Save(ByVal PermissionTypeID? As Integer, ByVal UserRoleSecurityID? As Integer) As ProcResult

            Dim objParams As New List(Of SqlParameter)
            Dim objResult As ProcResult
            Dim sError As String = Nothing

            APSV.LastActivityDateTime = Date.Now()

            Try

                objParams.Add(ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input, CObj(PermissionTypeID)))
                ' InputOutput lets the procedure hand back the saved ID; it is read back under the
                ' name "@UserRoleSecurityID".
                objParams.Add(ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, ParameterDirection.InputOutput, CObj(UserRoleSecurityID)))
                objResult = New ProcResult With {
                    .ProcName = "usp_Permissions_SaveDBUserRoleSecurity",
                    .RootName = "DBUserRoleSecurity",
                    .Parameters = objParams,
                    .ProcType = Enums.ProcType.SAVE
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim objConn As New Connection()
                Dim objComm As SqlCommand
                Dim lngStart As Long = Date.Now.Ticks

                Try

                    If Not objConn.OpenConn _
                    (
                        _appDbCredentials.Server,
                        _appDbCredentials.Database,
                        _appDbCredentials.UserName,
                        _appDbCredentials.Password
                    ) _
                        Then
                        Throw New Exception(objConn.ConnectionError)
                    End If

                    objComm = New SqlCommand With {
                        .Connection = objConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_SaveDBUserRoleSecurity),
                        .CommandText = objResult.ProcName
                    }

                    objComm.Parameters.AddRange(objParams.ToArray)
                    objComm.ExecuteNonQuery()

                    ' A DBNull ID counts as a failure: the exception is caught below and recorded
                    ' on the result.
                    If objComm.Parameters("@UserRoleSecurityID").Value Is System.DBNull.Value Then
                        Throw New Exception("No value was returned for UserRoleSecurityID")
                    Else
                        objResult.ReturnValue = CType(objComm.Parameters("@UserRoleSecurityID").Value, Integer?)
                        ' Outside web mode, a web cache expiry is also saved through DataLayer
                        ' after a successful save.
                        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16080)
                    End If

                    objResult.Finalise(sError, lngStart)

                Catch SQLex As SqlException

                    objResult.Finalise(sError, lngStart, Nothing, Nothing, SQLex)
                    Exit Try

                Catch ex As Exception

                    objResult.Finalise(sError, lngStart, Nothing, ex, Nothing)
                    Exit Try

                Finally

                    ' Runs whether the save succeeded or failed, so related cache is expired in
                    ' both cases.
                    CacheExpiry.ExpireSaveRelatedCache()
                    objConn?.CloseConn()
                    objConn.Dispose()

                End Try

                ' Reached after both success and caught errors; the caller inspects the result to
                ' tell which.
                Return objResult

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function


    End Class

End Namespace
