Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser

''' <summary>
''' Reads one user through usp_Permissions_GetDBUser, and saves and deletes users.
''' </summary>
Public Class API
    ''' <summary>
    ''' Credentials for every connection that Get, Save and Delete open; set once in the constructor
    ''' and never replaced.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared cache of loaded users. It is a BlockingCollection, so Get can take entries out and
    ''' put them back while it sweeps out expired ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts the matches instead of testing for any, so two entries with the same
            ' CacheItemID give False, just as no entry does.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the cached user for this DBUserID, or loads it and caches it. A failed load is returned without being cached.
    ''' </summary>
    Public Function [Get](Optional DBUserID As Integer? = Nothing) As CacheItem

        ' Starts as a fresh, unloaded entry keyed by the requested ID. The loop below replaces it
        ' when the cache holds a match.
        Dim retObj As New CacheItem(DBUserID)
        retObj.ProcName = "usp_Permissions_GetDBUser"
        retObj.RootName = "DBUser"
        retObj.RootDisplayName = "DBUser"

        Dim callStack As String = Nothing
        ' Records activity on every call, whether or not the cache answers it.
        APSV.LastActivityDateTime = Date.Now

        Try

            ' Sweeps out expired entries. The loop runs Count times, a number fixed when the loop
            ' starts, and each pass takes one entry and puts it back only if its ExpiryDateTime is
            ' still in the future. With entries expiring at 10:05 and 09:55 and the time now
            ' 10:00, the first goes back and the second is dropped.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Searches the entries that expire latest first, so if two live entries share a
            ' DBUserID, the one that expires later wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If Not GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then Continue For

                ' A hit swaps in the cached object itself, so the caller gets the same instance
                ' that stays in the cache.
                retObj = item
                Exit For
            Next


            ' A cached entry always has a table, because it is given one before it is added. So
            ' only a miss reaches the database, and a hit skips this whole block.
            If retObj.MasterData Is Nothing Then
                ' The load time in ticks becomes the entry's ID, which is the value CacheExists
                ' looks up.
                retObj.CacheItemID = Date.Now.Ticks
                ' The timeout, expiry and row cap for this procedure are all read from
                ' APSV.DataLayer, so they can change without any change here.
                retObj.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_GetDBUser)
                retObj.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_Permissions_GetDBUser)
                retObj.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_Permissions_GetDBUser)

                Dim conn As New Framework.Connection
                Dim comm As SqlCommand
                Dim adaptor As New SqlDataAdapter
                Dim datatable As New DataTable

                ' Start time in ticks, passed to Finalise together with the outcome.
                Dim cacheSW As Long = Date.Now.Ticks

                retObj.Parameters = retObj.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    ' A failed open becomes an exception that carries the connection's error text,
                    ' so it is reported through the general catch like any other failure.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    comm = New SqlCommand With {.Connection = conn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = retObj.QueryTimeout,
                                                .CommandText = retObj.ProcName}

                    ' The parameters are built from the entry's key, so the query matches the
                    ' DBUserID the entry is cached under.
                    comm.Parameters.AddRange(retObj.SQLParameters.ToArray)

                    adaptor.SelectCommand = comm
                    ' BeginLoadData suspends constraint checks and index upkeep while Fill loads
                    ' the rows, and EndLoadData restores them.
                    datatable.BeginLoadData()
                    adaptor.Fill(datatable)
                    datatable.EndLoadData()

                    Dim rowCount As Integer = datatable.Rows.Count
                    ' MaxRows is nullable. When it is Nothing, the comparison yields Nothing,
                    ' which If treats as False, so no cap applies. With MaxRows 500 and 620 rows,
                    ' the first 500 rows are kept and IsMaxRows is set. A MaxRows of 0 leaves no
                    ' rows to copy, so CopyToDataTable throws and the general catch records the
                    ' error.
                    If rowCount > retObj.MaxRows Then
                        retObj.IsMaxRows = True
                        datatable = datatable.AsEnumerable.Take(retObj.MaxRows.Value).CopyToDataTable
                    End If

                    retObj.MasterData = datatable

                    ' Reached only after a successful fill, so an entry that failed to load never
                    ' enters the cache.
                    CacheItemList.Add(retObj)
                    retObj.Finalise(callStack, cacheSW)
                Catch sqlex As SqlException
                    ' SQL errors and other errors go to Finalise in different argument positions,
                    ' so it can tell them apart.
                    retObj.Finalise(callStack, cacheSW, , , sqlex)
                Catch ex As Exception
                    retObj.Finalise(callStack, cacheSW, , ex)
                Finally
                    ' Closes and disposes the connection and the adaptor whether the load
                    ' succeeded or threw.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adaptor.Dispose()
                End Try
                ' A failed load is returned here and never reaches the max-rows handler.
                If Not retObj.Success Then Return retObj
            End If

            ' Runs for cache hits too, so a capped entry raises the handler every time it is
            ' returned.
            If retObj.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(retObj)

            Return retObj

        Finally
            ' Runs on every exit, including cache hits, where ShowDALHourGlass was never called.
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Saves the user; the procedure writes the user ID back into DBUserID, returned as ReturnValue.
    ''' </summary>
    Public Function Save(DBUserID As Integer?, DisplayName As String, EmailAddress As String, IsActive As Boolean, OfficePhone As String, UserInitials As String, UserName As String, UserRoleID As Integer?, HasTwoFactor As Boolean, ClientID As Integer?, DefaultLocationID As Integer?, IsAutoCollapseFilterPanel As Boolean, IsAutoCollapseLeftMenu As Boolean, SignatureImage As Byte(), IsStatementLimitExceededRecipient As Boolean, IsUseCase4Authorised As Boolean) As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try
            ' Declared InputOutput, so the procedure can both receive the ID and write one back;
            ' the value is read after the command runs.
            args.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
            args.Add(Helpers.ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
            args.Add(Helpers.ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            args.Add(Helpers.ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
            args.Add(Helpers.ParameterHelper.CreateParameter("UserInitials", SqlDbType.VarChar, ParameterDirection.Input, UserInitials))
            args.Add(Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
            args.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            args.Add(Helpers.ParameterHelper.CreateParameter("HasTwoFactor", SqlDbType.Bit, ParameterDirection.Input, HasTwoFactor))
            args.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            args.Add(Helpers.ParameterHelper.CreateParameter("DefaultLocationID", SqlDbType.Int, ParameterDirection.Input, DefaultLocationID))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsAutoCollapseFilterPanel", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseFilterPanel))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsAutoCollapseLeftMenu", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseLeftMenu))
            args.Add(Helpers.ParameterHelper.CreateParameter("SignatureImage", SqlDbType.VarBinary, ParameterDirection.Input, SignatureImage))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsStatementLimitExceededRecipient", SqlDbType.Bit, ParameterDirection.Input, IsStatementLimitExceededRecipient))
            args.Add(Helpers.ParameterHelper.CreateParameter("IsUseCase4Authorised", SqlDbType.Bit, ParameterDirection.Input, IsUseCase4Authorised))

            ' Holds the procedure name and the parameters for Finalise to report; ProcType marks
            ' the call as a save.
            Dim r As New ProcResult With {.ProcName = "usp_Permissions_SaveDBUser",
                                          .RootName = "DBUser",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.SAVE}

            ' Shown inside the outer Try, so the outer Finally always hides it.
            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            cacheSW = Date.Now.Ticks
            Dim comm As New SqlCommand
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                ' Unlike in Get, the timeout goes straight into the command and is not kept on the
                ' result.
                comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_SaveDBUser)
                comm.CommandText = r.ProcName
                comm.Parameters.AddRange(args.ToArray)

                ' Output parameters are filled in only once the command has run, so the ID check
                ' must come after this call.
                comm.ExecuteNonQuery()

                ' A DBNull ID is turned into an exception, so Finalise records the save as failed
                ' even though the procedure ran.
                If comm.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")

                r.ReturnValue = comm.Parameters("@DBUserID").Value

                ' Runs only outside the web host; the number is passed as it stands.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16078)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                ' Sits in Finally, so related caches are expired whether the save succeeded or
                ' failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            ' Errors are reported through r and not thrown, so callers must check its outcome.
            Return r

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Deletes the user.
    ''' </summary>
    Public Function Delete(DBUserID As Integer?) As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try
            ' Input only, because Delete reads nothing back from the procedure.
            args.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

            Dim r As New ProcResult With {.ProcName = "usp_Permissions_DeleteDBUser",
                                          .RootName = "DBUser",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            cacheSW = Date.Now.Ticks
            Dim comm As New SqlCommand
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_DeleteDBUser)
                comm.CommandText = r.ProcName
                comm.Parameters.AddRange(args.ToArray)

                comm.ExecuteNonQuery()

                ' Same rule as in Save, with its own number.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16049)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                ' Runs even when the delete failed.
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
