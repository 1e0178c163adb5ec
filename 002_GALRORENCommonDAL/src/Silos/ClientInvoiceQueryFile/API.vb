' Reads and writes client invoice query file rows through stored procedures and keeps read results
' in an in-memory cache of CacheItem objects. Get first drops expired cache items and reuses a
' live item whose ClientInvoiceQueryID matches. Otherwise it runs the read procedure, trims the
' rows to the configured maximum and adds the new item to CacheItemList. Save and Delete run their
' procedures and then, through CacheExpiry, clear caches that hold this data, so later reads go
' back to the database. Get, Save and Delete each record activity time, hide the shared hourglass
' in an outer Finally, and pass errors to Finalise instead of throwing them.
Namespace Silos.ClientInvoiceQueryFile
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Shared by every Get on this instance; BlockingCollection lets items be taken off and
    ''' re-added while the list is being swept.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceQueryFile"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so both no match and duplicate matches
    ''' give False; Get sets these IDs from DateTime.Now.Ticks.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Starts from a fresh item for the requested key, which is replaced by a matching cached item
    ''' or else filled from the database.
    ''' </summary>
    Public Function [Get](Optional ClientInvoiceQueryID As Integer? = Nothing) As CacheItem
        Dim vCI As New CacheItem(ClientInvoiceQueryID)
        vCI.ProcName = "usp_GetClientInvoiceQueryFile"
        vCI.RootName = "ClientInvoiceQueryFile"
        vCI.RootDisplayName = "ClientInvoiceQueryFile"

        Dim ProcCallerMemberName As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            Dim TakenItem As CacheItem = Nothing
            ' The count is read once when the loop starts, so each item is taken off once and put
            ' back only if its expiry is still in the future; with three items of which one has
            ' expired, two remain.
            For TakeIndex As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(TakenItem) AndAlso TakenItem.ExpiryDateTime > DateTime.Now Then
                    CacheItemList.Add(TakenItem)
                End If
            Next

            ' Latest expiry first, so the freshest match wins; either branch stops at the first
            ' item whose ClientInvoiceQueryID matches exactly, whether or not that item was
            ' truncated.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(OrderItem) OrderItem.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceQueryID, ClientInvoiceQueryID) Then
                        vCI = item
                        Exit For
                    End If
                Else
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceQueryID, ClientInvoiceQueryID) Then
                        vCI = item
                        Exit For
                    End If
                End If
            Next

            ' A cached match already has MasterData, so the database is queried only on a miss.
            If vCI.MasterData Is Nothing Then

                ' The tick count becomes the item's ID, which CacheExists looks up.
                vCI.CacheItemID = DateTime.Now.Ticks
                ' Timeout, cache lifetime and row limit are all looked up for this one procedure.
                vCI.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceQueryFile)
                vCI.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceQueryFile)
                vCI.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceQueryFile)

                Dim oDALConn As New Framework.Connection

                Dim sqlCmd As SqlClient.SqlCommand
                Dim SQLAdapter As New SqlClient.SqlDataAdapter
                Dim dt As New Data.DataTable

                ' Start time handed to Finalise on every outcome, success or failure.
                Dim SQLStartTicks As Long = DateTime.Now.Ticks

                vCI.Parameters = vCI.SQLParameters

                Try

                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception so that it reaches the same Finalise
                    ' path as other errors.
                    If Not oDALConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                        Throw New Exception(oDALConn.ConnectionError)
                    End If

                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = oDALConn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = vCI.QueryTimeout,
                        .CommandText = vCI.ProcName
                    }
                    ' SQLParameters builds new parameter objects on each read, so this command
                    ' gets its own set rather than the one stored in vCI.Parameters; a
                    ' SqlParameter can belong to only one command's collection.
                    sqlCmd.Parameters.AddRange(vCI.SQLParameters.ToArray)
                    SQLAdapter.SelectCommand = sqlCmd
                    ' Suspends notifications, index upkeep and constraint checks while Fill loads
                    ' the rows.
                    dt.BeginLoadData()
                    SQLAdapter.Fill(dt)
                    dt.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, the first 500 rows are kept and
                    ' IsMaxRows is set, which later triggers HandleDALIsMaxRows.
                    If dt.Rows.Count > vCI.MaxRows Then
                        vCI.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(vCI.MaxRows).CopyToDataTable
                    End If

                    vCI.MasterData = dt
                    ' Reached only when the fill succeeded; an exception earlier skips this line,
                    ' so a failed query is not cached.
                    CacheItemList.Add(vCI)
                    vCI.Finalise(ProcCallerMemberName, SQLStartTicks)

                Catch ex As SqlClient.SqlException
                    vCI.Finalise(ProcCallerMemberName, SQLStartTicks, sqlException:=ex)
                Catch ex As Exception
                    vCI.Finalise(ProcCallerMemberName, SQLStartTicks, exception:=ex)
                Finally
                    ' Closes and disposes the connection whether or not the query failed.
                    oDALConn?.CloseConn()
                    oDALConn.Dispose()
                    SQLAdapter.Dispose()
                End Try
                ' Errors were handed to Finalise rather than thrown, so the failed item goes back
                ' to the caller and the max-rows handler is skipped.
                If Not vCI.Success Then
                    Return vCI
                End If

            End If

            ' Also runs on cache hits, so a truncated cached item raises the handler each time it
            ' is served.
            If vCI.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(vCI)
            End If

            Return vCI
        Finally
            ' Runs on every path, including cache hits where the hourglass was never shown.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Returns a ProcResult that carries the saved row's ID, or the error passed to Finalise.
    ''' </summary>
    Public Function Save(ClientInvoiceQueryFileID As Integer?, ClientInvoiceQueryID As Integer?, FileRefID As Integer?) As Framework.ProcResult

        Dim vParams As New List(Of SqlClient.SqlParameter)
        Dim ProcCallerMemberName As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            ' InputOutput: the given ID goes in, and the procedure writes the resulting ID back
            ' into this same parameter, which is read after the call.
            vParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceQueryFileID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceQueryFileID))
            vParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceQueryID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceQueryID))
            vParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))

            Dim ProcResult As New Framework.ProcResult With {
                .ProcName = "usp_SaveClientInvoiceQueryFile",
                .RootName = "ClientInvoiceQueryFile",
                .Parameters = vParams,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim oDALConn As New Framework.Connection
            Dim sqlCmd As SqlClient.SqlCommand
            Dim SQLStartTicks As Long = DateTime.Now.Ticks

            Try

                If Not oDALConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                    Throw New Exception(oDALConn.ConnectionError)
                End If

                sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = oDALConn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientInvoiceQueryFile),
                        .CommandText = ProcResult.ProcName
                    }
                sqlCmd.Parameters.AddRange(vParams.ToArray)
                sqlCmd.ExecuteNonQuery()
                ' DBNull means the procedure gave back no ID; raising here routes that case into
                ' the general exception branch.
                If sqlCmd.Parameters("@ClientInvoiceQueryFileID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ClientInvoiceQueryFileID")
                Else
                    ProcResult.ReturnValue = DirectCast(sqlCmd.Parameters("@ClientInvoiceQueryFileID").Value, Integer?)
                End If

                ' Only outside web mode, a fixed code is passed to DBWebCacheExpiry.Save; Delete
                ' passes a different one.
                If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                    GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22416)
                End If

                ProcResult.Finalise(ProcCallerMemberName, SQLStartTicks)

            Catch ex As SqlClient.SqlException
                ProcResult.Finalise(ProcCallerMemberName, SQLStartTicks, sqlException:=ex)
            Catch ex As Exception
                ProcResult.Finalise(ProcCallerMemberName, SQLStartTicks, exception:=ex)
            Finally
                ' In Finally, so the related caches are cleared even when the save failed.
                ClientInvoiceQueryFile.CacheExpiry.ExpireSaveRelatedCache()
                oDALConn?.CloseConn()
                oDALConn.Dispose()
            End Try

            Return ProcResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Public Function Delete(ClientInvoiceQueryFileID As Integer?) As Framework.ProcResult

        Dim vParams As New List(Of SqlClient.SqlParameter)
        Dim ProcCallerMemberName As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            ' Input only, since the delete returns no value to read back.
            vParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceQueryFileID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceQueryFileID))

            Dim ProcResult As New Framework.ProcResult With {
                .ProcName = "usp_DeleteClientInvoiceQueryFile",
                .RootName = "ClientInvoiceQueryFile",
                .Parameters = vParams,
                .ProcType = Constants.Enums.ProcType.DELETE
            }

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim oDALConn As New Framework.Connection
            Dim SQLStartTicks As Long = DateTime.Now.Ticks

            Try

                If Not oDALConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                    Throw New Exception(oDALConn.ConnectionError)
                End If

                ' The command stays unnamed; every setting and the call go through this With
                ' block.
                With New SqlClient.SqlCommand
                    .Connection = oDALConn.Conn
                    .CommandType = System.Data.CommandType.StoredProcedure
                    .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientInvoiceQueryFile)
                    .CommandText = ProcResult.ProcName
                    .Parameters.AddRange(vParams.ToArray)
                    .ExecuteNonQuery()

                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then
                        GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22414)
                    End If

                End With

                ProcResult.Finalise(ProcCallerMemberName, SQLStartTicks)

            Catch ex As SqlClient.SqlException
                ProcResult.Finalise(ProcCallerMemberName, SQLStartTicks, sqlException:=ex)
            Catch ex As Exception
                ProcResult.Finalise(ProcCallerMemberName, SQLStartTicks, exception:=ex)
            Finally
                ' Also in Finally, so the caches are cleared whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                oDALConn?.CloseConn()
                oDALConn.Dispose()
            End Try

            Return ProcResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class
End Namespace
