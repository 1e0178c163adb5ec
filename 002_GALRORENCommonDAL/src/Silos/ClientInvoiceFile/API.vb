' Reads, saves and deletes client invoice file records through stored procedures, and keeps read
' results in an in-memory cache shared by all callers of one instance. Get first drops expired
' cache entries, then returns a cached table whose ClientInvoiceID matches, or queries the
' database and caches the result. Save and Delete open a fresh connection per call and expire
' related cache entries afterwards, whether or not they succeed. Each method stamps
' APSV.LastActivityDateTime and hides the hourglass callback in an outer Finally. Database errors
' are caught and recorded through Finalise on the returned object instead of being thrown to the
' caller.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceFile
Public Class API

    ''' <summary>
    ''' Connection details used to open a new connection on every Get, Save and Delete call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Thread-safe cache of fetched results. Get purges expired entries from it by taking each one
    ''' out and re-adding only the unexpired ones.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceFile"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this ID. No match, or two or more
            ' entries with the same ID, both give False. IDs come from Date.Now.Ticks when an
            ' entry is fetched.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem
        ' This fresh item is the result unless a cached entry matches. Its MasterData stays
        ' Nothing, which is what later triggers the database query.
        Dim item As New CacheItem(ClientInvoiceID)

        With item
            .ProcName = "usp_GetClientInvoiceFile"
            .RootName = "ClientInvoiceFile"
            .RootDisplayName = "ClientInvoiceFile"
        End With

        Dim sp_name As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            Dim expiryCheckTime As Date = Date.Now
            Dim queuedItem As CacheItem = Nothing
            ' The loop bound is read once, so each entry present at the start is taken once. With
            ' 3 entries and one past its ExpiryDateTime, the loop ends with 2 entries and the
            ' expired one is dropped.
            For pass As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(queuedItem) AndAlso queuedItem.ExpiryDateTime > expiryCheckTime Then
                    CacheItemList.Add(queuedItem)
                End If
            Next

            ' Entries with the latest expiry are checked first, so the most recently cached match
            ' wins. In both branches the first entry whose ClientInvoiceID matches is used and the
            ' loop stops.
            For Each itm In CacheItemList.OrderByDescending(Function(at) at.ExpiryDateTime)
                If itm.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(itm.ClientInvoiceID, ClientInvoiceID) Then
                        item = itm
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(itm.ClientInvoiceID, ClientInvoiceID) Then
                        item = itm
                        Exit For
                    End If
                End If
            Next

            ' Reached only when no cached entry matched. Timeout, cache lifetime and row limit are
            ' looked up per stored procedure before querying.
            If item.MasterData Is Nothing Then
                ' Becomes the key that CacheExists searches for.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceFile)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceFile)
                item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceFile)

                Dim conn As New Framework.Connection
                Dim comm As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim t_stamp As Long = Date.Now.Ticks

                item.Parameters = item.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    'open connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an exception, so it is recorded by the generic
                        ' Finalise branch below.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'create command object
                    comm = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }

                    comm.Parameters.AddRange(item.SQLParameters.ToArray())

                    adapter.SelectCommand = comm

                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' MaxRows is nullable. If it is Nothing, the comparison is not True and no
                    ' truncation happens. Example: with MaxRows 500 and 620 rows returned, only
                    ' the first 500 rows are kept and IsMaxRows is set.
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable()
                    End If

                    item.MasterData = dt

                    ' Only successfully filled results are cached. A failed query leaves
                    ' MasterData unset and never reaches the cache.
                    CacheItemList.Add(item)

                    item.Finalise(sp_name, t_stamp)

                Catch eSQL As SqlException
                    ' SQL errors go in the fifth Finalise argument and all other errors in the
                    ' fourth, so callers can tell them apart.
                    item.Finalise(sp_name, t_stamp, , , eSQL)
                Catch ex As Exception
                    item.Finalise(sp_name, t_stamp, , ex)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed fetch returns here, so the max-rows handler is skipped. The outer
                ' Finally still hides the hourglass.
                If Not item.Success Then
                    Return item
                End If
            End If

            ' Applies to a fresh result or a cached one that was truncated earlier, so the handler
            ' runs on every Get that returns a truncated table.
            If item.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(item)
            End If

            Return item

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' ClientInvoiceFileID is sent as InputOutput, and the value the procedure writes back becomes
    ''' ReturnValue.
    ''' </summary>
    Public Function Save(ClientInvoiceFileID As Integer?, ClientInvoiceID As Integer?, FileRefID As Integer?, Optional IsClientVisible As Boolean = False, Optional IsInvoice As Boolean = False, Optional IsStatement As Boolean = False, Optional ClientID As Integer? = Nothing, Optional IsPDFFile As Boolean = False, Optional IsCSVFile As Boolean = False, Optional IsAttachment As Boolean = False) As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim sp_name As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            params.Add(ParameterHelper.CreateParameter("ClientInvoiceFileID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceFileID))
            params.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
            params.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            params.Add(ParameterHelper.CreateParameter("IsClientVisible", SqlDbType.Bit, ParameterDirection.Input, IsClientVisible))
            params.Add(ParameterHelper.CreateParameter("IsInvoice", SqlDbType.Bit, ParameterDirection.Input, IsInvoice))
            params.Add(ParameterHelper.CreateParameter("IsStatement", SqlDbType.Bit, ParameterDirection.Input, IsStatement))
            params.Add(ParameterHelper.CreateParameter("IsPDFFile", SqlDbType.Bit, ParameterDirection.Input, IsPDFFile))
            params.Add(ParameterHelper.CreateParameter("IsCSVFile", SqlDbType.Bit, ParameterDirection.Input, IsCSVFile))
            params.Add(ParameterHelper.CreateParameter("IsAttachment", SqlDbType.Bit, ParameterDirection.Input, IsAttachment))

            Dim proc As New ProcResult() With {
                .ProcName = "usp_SaveClientInvoiceFile",
                .RootName = "ClientInvoiceFile",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            ' Shown before the connection opens and hidden by the outer Finally, even if building
            ' the parameters throws first.
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim comm As SqlCommand
            Dim t_stamp As Long = Date.Now.Ticks

            Try
                'open connection
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                'create command object
                comm = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientInvoiceFile),
                    .CommandText = proc.ProcName
                }

                comm.Parameters.AddRange(params.ToArray)

                'execute query
                comm.ExecuteNonQuery()

                ' A missing output ID counts as a failure and is recorded through the generic
                ' exception branch, not returned as success.
                If comm.Parameters("@ClientInvoiceFileID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ClientInvoiceFileID")
                Else
                    proc.ReturnValue = comm.Parameters("@ClientInvoiceFileID").Value
                End If

                'setting cache expiry
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(22187)
                End If

                proc.Finalise(sp_name, t_stamp)

            Catch eSQL As SqlException
                proc.Finalise(sp_name, t_stamp, , , eSQL)
            Catch ex As Exception
                proc.Finalise(sp_name, t_stamp, , ex)
            Finally
                ' Runs in Finally, so related cache entries are expired even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return proc

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Sends only the ID to the delete procedure. Failures are reported through the returned
    ''' ProcResult, not thrown.
    ''' </summary>
    Public Function Delete(ClientInvoiceFileID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)
        Dim sp_name As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            params.Add(ParameterHelper.CreateParameter("ClientInvoiceFileID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceFileID))

            Dim proc As New ProcResult() With {
                .ProcName = "usp_DeleteClientInvoiceFile",
                .RootName = "ClientInvoiceFile",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.DELETE
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim comm As SqlCommand
            Dim t_stamp As Long = Date.Now.Ticks

            Try
                'open connection
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' Same pattern as Save: a connection failure is turned into an exception and
                    ' recorded through Finalise.
                    Throw New Exception(conn.ConnectionError)
                End If

                'create command object
                comm = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientInvoiceFile),
                    .CommandText = proc.ProcName
                }

                comm.Parameters.AddRange(params.ToArray)

                'execute query
                comm.ExecuteNonQuery()

                'setting cache expiry
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(22413)
                End If

                proc.Finalise(sp_name, t_stamp)

            Catch eSQL As SqlException
                proc.Finalise(sp_name, t_stamp, , , eSQL)
            Catch ex As Exception
                proc.Finalise(sp_name, t_stamp, , ex)
            Finally
                ' Runs in Finally, so delete-related cache entries are expired on success and on
                ' failure alike.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return proc

        Finally
            ' Always hides the hourglass shown before the connection opened.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
