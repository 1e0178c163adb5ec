' Reads, saves and deletes the DBWebCacheExpiry data through stored procedures, and keeps read
' results in an in-memory list of CacheItem objects. Get first removes expired entries from
' CacheItemList. It then returns the entry with the latest expiry if one remains; otherwise it
' fills a DataTable from the database, trims it to the row limit and adds it to the list. Save and
' Delete run their procedures without caching and then call the matching CacheExpiry hook.
' Database and connection failures are recorded on the returned result through Finalise rather
' than thrown, and every method stamps the shared last-activity time and hides the busy indicator
' in an outer Finally.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBWebCacheExpiry

    Public Class API

#Enable Warning BC42105, BC42106, BC42107, BC42358

        ''' <summary>
        ''' Connection details passed to OpenConn by every method; set once in the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' BlockingCollection allows concurrent Add and TryTake; its default backing store is a
        ''' FIFO queue, which the expiry sweep in Get relies on.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DBWebCacheExpiry"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the id, so an id that is absent
                ' or present twice gives False; ids are the tick counts set when Get loads fresh
                ' data.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns cached data when any unexpired entry exists, otherwise queries the database;
        ''' callers check Success on the result instead of catching exceptions.
        ''' </summary>
        Public Function [Get]() As CacheItem

            'ProcName, RootName, RootDisplayName can never be overwritten
            Dim wpResult As New CacheItem With {
                .ProcName = "usp_System_GetDBWebCacheExpiry",
                .RootName = "DBWebCacheExpiry",
                .RootDisplayName = "DBWebCacheExpiry"
            }
            Dim ExceptionGUID As String = Nothing
            ' Stamped before any work, so cache hits also count as activity.
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try
                'delete expired cache records
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs once per item counted at the start. Each item is taken from
                    ' the front and re-added at the back only if its expiry is still in the
                    ' future, so every entry is checked exactly once; three items with one expired
                    ' leave two.
                    Dim ci As CacheItem = Nothing
                    If CacheItemList.TryTake(ci) AndAlso ci.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(ci)
                Next

                Dim cachedItem As CacheItem
                ' Picks the entry that expires last. With an empty list the body never runs and
                ' wpResult keeps the fresh item with no MasterData, which forces the database read
                ' below.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
                    wpResult = cachedItem
                    Exit For
                Next

                If wpResult.MasterData Is Nothing Then
                    ' The load time in ticks becomes the id that CacheExists looks up.
                    wpResult.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row limit come from per-procedure settings in
                    ' the data layer.
                    wpResult.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)
                    wpResult.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)
                    wpResult.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBWebCacheExpiry)

                    Dim conn As New Framework.Connection
                    Dim queryDA As New SqlClient.SqlDataAdapter
                    Dim dtTemp As New DataTable

                    Dim lngSaveStartTicks As Long = DateTime.Now.Ticks

                    ' wpResult is typed as this silo's CacheItem, so its shadowing SQLParameters
                    ' supplies an empty list and the procedure is called with no arguments.
                    wpResult.Parameters = wpResult.SQLParameters

                    Try
                        ' Shown only when the database is actually queried, but the outer Finally
                        ' hides it on cache hits too.
                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes an exception so it is reported through the
                            ' general Finalise catch below.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        Dim querySQLCMD As New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = wpResult.QueryTimeout,
                            .CommandText = wpResult.ProcName
                        }

                        querySQLCMD.Parameters.AddRange(wpResult.SQLParameters.ToArray())
                        queryDA.SelectCommand = querySQLCMD
                        ' BeginLoadData suspends notifications and constraint checks while Fill
                        ' adds rows; EndLoadData restores them.
                        dtTemp.BeginLoadData()
                        queryDA.Fill(dtTemp)
                        dtTemp.EndLoadData()

                        ' Example: 150 rows with MaxRows 100 sets IsMaxRows and keeps the first
                        ' 100. If MaxRows is Nothing, the nullable comparison yields Nothing,
                        ' which If treats as False, so nothing is trimmed.
                        If dtTemp.Rows.Count > wpResult.MaxRows Then
                            wpResult.IsMaxRows = True
                            dtTemp = dtTemp.AsEnumerable.Take(wpResult.MaxRows.Value).CopyToDataTable
                        End If

                        wpResult.MasterData = dtTemp

                        ' Added before Finalise; any exception earlier in the block skips the add,
                        ' so failed reads never enter the list.
                        CacheItemList.Add(wpResult)

                        ' The success call passes Nothing in both exception slots; the catches
                        ' below fill the fourth argument for general errors and the fifth for
                        ' SqlException.
                        wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, Nothing, Nothing, False)
                    Catch getEx As SqlClient.SqlException
                        wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, Nothing, getEx, False)
                    Catch ex As Exception
                        wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        queryDA.Dispose()
                    End Try

                    ' If we had an error, don't cache it
                    If Not wpResult.Success Then
                        Return wpResult
                    End If
                End If

                ' A cached entry that was trimmed when it was loaded triggers the max-rows
                ' callback again on every hit, just like a fresh trimmed result.
                If wpResult.IsMaxRows Then
                    GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(wpResult)
                End If

                Return wpResult
            Finally
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Runs the save procedure with ProcID as an input-output parameter and returns the value
        ''' the procedure writes back as ReturnValue.
        ''' </summary>
        Public Function Save(ProcID As Integer?) As Framework.ProcResult

            'initial setup
            Dim queryWithNoInputParams As New List(Of SqlClient.SqlParameter)
            Dim ExceptionGUID As String = Nothing
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
            Try
                ' InputOutput lets the procedure overwrite the value, which is read back after
                ' ExecuteNonQuery.
                queryWithNoInputParams.Add(Helpers.ParameterHelper.CreateParameter("ProcID", SqlDbType.Int, ParameterDirection.InputOutput, ProcID))

                Dim wpResult As New Framework.ProcResult With {
                    .ProcName = "usp_System_SaveDBWebCacheExpiry",
                    .RootName = "DBWebCacheExpiry",
                    .Parameters = queryWithNoInputParams,
                    .ProcType = Constants.Enums.ProcType.SAVE
                }

                'execute data access code
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim lngSaveStartTicks As Long = DateTime.Now.Ticks

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveDBWebCacheExpiry),
                        .CommandText = wpResult.ProcName
                    }

                    cmd.Parameters.AddRange(queryWithNoInputParams.ToArray())
                    cmd.ExecuteNonQuery()

                    ' A null output counts as failure: the thrown exception lands in the general
                    ' catch and is recorded by Finalise.
                    If cmd.Parameters("@ProcID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ProcID")
                    Else
                        wpResult.ReturnValue = CType(cmd.Parameters("@ProcID").Value, Integer?)
                    End If

                    wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' In Finally, so the related-cache hook runs whether the save succeeded or
                    ' failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                Return wpResult

            Finally
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Runs the delete procedure with an empty parameter list; unlike Save, nothing is read
        ''' back, so no ReturnValue is set.
        ''' </summary>
        Public Function Delete() As Framework.ProcResult

            Dim queryWithNoInputParams As New List(Of SqlClient.SqlParameter)
            Dim ExceptionGUID As String = Nothing
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
            Try
                Dim wpResult As New Framework.ProcResult With {
                    .ProcName = "usp_System_DeleteDBWebCacheExpiry",
                    .RootName = "DBWebCacheExpiry",
                    .Parameters = queryWithNoInputParams,
                    .ProcType = Constants.Enums.ProcType.DELETE
                }

                'execute data access code
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim lngSaveStartTicks As Long = DateTime.Now.Ticks

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    Dim cmd As New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_DeleteDBWebCacheExpiry),
                        .CommandText = wpResult.ProcName
                    }

                    cmd.Parameters.AddRange(queryWithNoInputParams.ToArray())
                    cmd.ExecuteNonQuery()
                    wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    wpResult.Finalise(ExceptionGUID, lngSaveStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' As in Save, the delete hook runs on success and failure alike.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                Return wpResult

            Finally
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function
    End Class

End Namespace
