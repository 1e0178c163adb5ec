' Reads and writes the system configuration behind usp_System_GetConfig and usp_System_SaveConfig.
' Get keeps an in-memory cache for each API instance: it purges expired CacheItems, then reuses
' the item with the latest expiry regardless of ConfigID or fills a new one from the database.
' Only after that does it narrow the result with ApplyLinq(ConfigID). Save sends the four config
' values to the save procedure, reads back the ConfigID output and, on success or failure, calls
' CacheExpiry.ExpireSaveRelatedCache. Both methods stamp APSV.LastActivityDateTime, wrap their
' work in the DAL hourglass callbacks and catch database and connection errors into Finalise.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data
Imports System.ComponentModel
Imports System.Linq

Namespace Silos.Config
    Public Class API
#Region " Properties "

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; zero or duplicate matches give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Methods "

        Public Function [Get](Optional ConfigID As Integer? = Nothing) As CacheItem

            ' Built without a ConfigID because the cached table is not keyed by ID; the ID is
            ' applied only at the end.
            Dim cacheItm As New CacheItem

            With cacheItm

                .ProcName = "usp_System_GetConfig"
                .RootName = "Config"
                .RootDisplayName = "Config"

                Dim ErrPos As String = Nothing

                APSV.LastActivityDateTime = Date.Now

                Try

                    ' Purges expired items: the bound is read once, so each existing item is taken
                    ' once and re-added only while its ExpiryDateTime lies in the future. For
                    ' example, 4 items with 2 expired leave 2.
                    For i As Integer = 1 To CacheItemList.Count
                        Dim item As CacheItem = Nothing
                        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                    Next

                    ' Takes the first item in latest-expiry order with no key comparison, because
                    ' one unfiltered table serves every ConfigID. An empty list leaves the new,
                    ' empty item in place.
                    For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                        cacheItm = item
                        Exit For
                    Next

                    ' A MasterData of Nothing means nothing was reused, so the database must be
                    ' queried.
                    If cacheItm.MasterData Is Nothing Then

                        ' These ticks become the ID that CacheExists looks up.
                        cacheItm.CacheItemID = Date.Now.Ticks
                        cacheItm.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig)
                        cacheItm.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig)
                        cacheItm.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig)

                        Dim conn = New Connection

                        Dim sqlSccaCommand As SqlClient.SqlCommand
                        Dim sqlDa As New SqlClient.SqlDataAdapter
                        Dim scda As DataTable = New DataTable
                        Dim DataGetStartTicks As Long = Date.Now.Ticks

                        cacheItm.Parameters = cacheItm.SQLParameters

                        Try

                            APSV.ShowDALHourGlass?.Invoke()

                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                Throw New Exception(conn.ConnectionError)
                            End If

                            sqlSccaCommand = New SqlClient.SqlCommand With {
                                                    .Connection = conn.Conn,
                                                    .CommandType = CommandType.StoredProcedure,
                                                    .CommandTimeout = cacheItm.QueryTimeout,
                                                    .CommandText = cacheItm.ProcName
                                                }

                            sqlSccaCommand.Parameters.AddRange(cacheItm.SQLParameters.ToArray)

                            sqlDa.SelectCommand = sqlSccaCommand

                            scda.BeginLoadData()
                            sqlDa.Fill(scda)
                            scda.EndLoadData()

                            Dim RecordsReturned As Integer = scda.Rows.Count
                            ' Nothing when no MaxRows is configured, which the If below treats as
                            ' False. With MaxRows 200 and 250 rows, the table is cut to its first
                            ' 200 rows and IsMaxRows is set.
                            Dim IsMaxRows As Boolean? = If(Not cacheItm.MaxRows Is Nothing, RecordsReturned > cacheItm.MaxRows, Nothing)

                            If IsMaxRows Then
                                cacheItm.IsMaxRows = True
                                scda = scda.AsEnumerable.Take(cacheItm.MaxRows).CopyToDataTable
                            End If

                            cacheItm.MasterData = scda

                            ' Added only on the success path, so a failed fetch never enters the
                            ' cache.
                            CacheItemList.Add(cacheItm)

                            cacheItm.Finalise(ErrPos, DataGetStartTicks, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlClient.SqlException
                            cacheItm.Finalise(ErrPos, DataGetStartTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            cacheItm.Finalise(ErrPos, DataGetStartTicks, Nothing, ex, Nothing, False)
                        Finally
                            conn?.CloseConn()
                            conn.Dispose()
                            sqlDa.Dispose()
                        End Try

                        ' Failed fetches return unfiltered and skip the max-rows handler.
                        If Not cacheItm.Success Then
                            Return cacheItm
                        End If

                    End If

                    If cacheItm.IsMaxRows Then
                        APSV.HandleDALIsMaxRows?.Invoke(cacheItm)
                    End If

                    ' ConfigID reaches the data only here, after caching, on both cache hits and
                    ' fresh fetches.
                    Return cacheItm.ApplyLinq(ConfigID)

                Finally
                    APSV.HideDALHourGlass?.Invoke()
                End Try

            End With

        End Function

        ''' <summary>
        ''' Runs the save procedure once on a fresh connection; ConfigID is passed InputOutput so
        ''' whatever value the procedure leaves in it becomes ReturnValue.
        ''' </summary>
        Public Function Save(ConfigID As Integer?, CurrentDateTime As Date?, TestEmailAddress As String, IsWebsiteOffline As Boolean) As ProcResult

            Dim LinqParameters As New List(Of SqlClient.SqlParameter)
            Dim ErrPos As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                ' Parameter order and types must match what usp_System_SaveConfig declares, since
                ' the command sends them by name as a stored procedure call.
                LinqParameters.Add(ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
                LinqParameters.Add(ParameterHelper.CreateParameter("CurrentDateTime", SqlDbType.DateTime, ParameterDirection.Input, CurrentDateTime))
                LinqParameters.Add(ParameterHelper.CreateParameter("TestEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, TestEmailAddress))
                LinqParameters.Add(ParameterHelper.CreateParameter("IsWebsiteOffline", SqlDbType.Bit, ParameterDirection.Input, IsWebsiteOffline))

                Dim saveResult = New ProcResult With {
                            .ProcName = "usp_System_SaveConfig",
                            .RootName = "Config",
                            .Parameters = LinqParameters,
                            .ProcType = Constants.Enums.ProcType.SAVE
                        }

                ' Shown only after the parameters are built; the outer Finally hides it even if
                ' building them threw.
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn = New Connection
                Dim sqlSccmdUpdate As SqlClient.SqlCommand
                Dim DataSaveStartTicks As Long = Date.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlSccmdUpdate = New SqlClient.SqlCommand With {
                                                .Connection = conn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveConfig),
                                                .CommandText = saveResult.ProcName
                                            }

                    sqlSccmdUpdate.Parameters.AddRange(LinqParameters.ToArray)

                    ' Any output values, including ConfigID, are only available after this call
                    ' returns.
                    sqlSccmdUpdate.ExecuteNonQuery()

                    ' A DBNull output counts as a failed save: the thrown exception lands in the
                    ' general Catch, and Finalise records it.
                    If sqlSccmdUpdate.Parameters("@ConfigID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ConfigID")
                    End If

                    ' Read only after the DBNull check has passed.
                    saveResult.ReturnValue = CType(sqlSccmdUpdate.Parameters("@ConfigID").Value, Integer?)

                    ' Only processes that are not web call DBWebCacheExpiry.Save, and they pass a
                    ' fixed argument.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16116)

                    saveResult.Finalise(ErrPos, DataSaveStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    saveResult.Finalise(ErrPos, DataSaveStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    saveResult.Finalise(ErrPos, DataSaveStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Sits in Finally, so related caches are expired whether the save succeeded,
                    ' failed or threw, and before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Errors are reported through saveResult after Finalise rather than thrown to the
                ' caller.
                Return saveResult

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace
