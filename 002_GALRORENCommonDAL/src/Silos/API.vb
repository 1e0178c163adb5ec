' Two data-access classes wrap stored procedures in the same way: build SQL parameters, open a
' connection through the framework Connection with stored credentials, run the procedure, and pass
' the outcome to the result object's Finalise. Success and failure are therefore reported through
' one object instead of thrown. The first class runs a process procedure with three optional
' inputs, gathers server info messages into its result, and expires process-related cache. The
' second reads stocktake asset data through an in-memory list of expiring cached results. It also
' saves a stocktake asset after checking the caller's user record and role permission, returning
' the id that the procedure writes back. Both record APSV activity time and wrap their work in
' show and hide calls for the busy indicator.
Imports GALROREN.Common.Domain.Constants
Imports GALROREN.Common.Domain.Exceptions
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Domain.Models
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants

Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Domain.Utilities.Internals
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL.Interfaces
Imports GALROREN.Common.DAL.Semaphore

Imports System.Collections.Concurrent
Imports System.Linq
Imports GALROREN.Common.Domain.Utilities
Imports GALROREN.Common.DAL.Silos.StockLocation_AssignDispatchPalletDispatchLoadID
Imports System.Data.Common

Namespace Silos
    Namespace StockLocation_AssignDispatchPalletDispatchLoadID
        Public Class API
            ''' <summary>
            ''' Credentials are fixed at construction and used for every connection this instance
            ''' opens.
            ''' </summary>
            Private ReadOnly _appDbCredentials As AppDBCredentials
            ''' <summary>
            ''' Execute replaces this builder on each call, and the handler appends to whichever
            ''' builder the field holds when a message arrives.
            ''' </summary>
            Private _infoMessage As System.Text.StringBuilder

            Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
            Friend Property CacheName As String = "StockLocation_AssignDispatchPalletDispatchLoadID"

            ''' <summary>
            ''' True only when exactly one cached item has the id; no match or a duplicate id both
            ''' give False.
            ''' </summary>
            Default Public ReadOnly Property CacheExists(id As Long) As Boolean
                Get
                    Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
                End Get
            End Property

            Public Sub New(appDbCredentials As AppDBCredentials)
                _appDbCredentials = appDbCredentials
            End Sub

            ''' <summary>
            ''' Every argument is optional; Undo left out is the Boolean default False. Errors from
            ''' the database work are captured into the returned ProcResult rather than thrown.
            ''' </summary>
            Public Function Execute(
                Optional DispatchLoadID As Integer? = Nothing,
                Optional StockLocationID As Integer? = Nothing,
                Optional Undo As Boolean = Nothing
            ) As ProcResult

                Dim thisProcResult As ProcResult


                Dim colParms As New List(Of SqlParameter)
                ' Nothing in this method assigns a key, so every Finalise call here receives
                ' Nothing for it.
                Dim cacheKey As String = Nothing

                APSV.LastActivityDateTime = DateTime.Now
                ' The outer Try makes sure the busy indicator is hidden on every exit, including a
                ' failure while the parameters are built.
                Try

                    colParms.Add(ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID))
                    colParms.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
                    colParms.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                    ' The same parameter list is stored on the result and added to the command, so
                    ' the result describes exactly what was sent.
                    thisProcResult = New ProcResult() With {.ProcName = "usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID", .RootName = "StockLocation_AssignDispatchPalletDispatchLoadID", .Parameters = colParms, .ProcType = Constants.Enums.ProcType.PROCESS}
                    APSV.ShowDALHourGlass?.Invoke()

                    Dim dbConnection = New Connection()
                    Dim dbCommand As New SqlCommand()
                    ' The start ticks are taken before the connection opens, so the timing passed
                    ' to Finalise includes connect time.
                    Dim start As Long = DateTime.Now.Ticks

                    Try
                        ' A fresh builder for each call keeps messages from an earlier run out of
                        ' this result.
                        _infoMessage = New System.Text.StringBuilder

                        ' OpenConn reports failure by returning False, so it is turned into an
                        ' exception that the general Catch below finalises.
                        If (Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        dbCommand.Connection = dbConnection.Conn
                        dbCommand.CommandType = CommandType.StoredProcedure
                        ' The timeout is looked up per procedure rather than left at the
                        ' SqlCommand default.
                        dbCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_AssignDispatchPalletDispatchLoadID)

                        dbCommand.CommandText = thisProcResult.ProcName
                        dbCommand.Parameters.AddRange(colParms.ToArray)

                        ' The handler must be attached before execution so that server messages
                        ' raised while the procedure runs are captured.
                        AddHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                        dbCommand.ExecuteNonQuery()

                        If Not APSV.IsWeb Then
                            APSV.DataLayer.DBWebCacheExpiry.Save(20679)
                        End If

                        ' Finalise with no exception arguments produces the successful result.
                        thisProcResult.Finalise(cacheKey, start)

                    Catch ex As SqlException
                        ' Finalise takes its arguments by position: a SqlException goes in the
                        ' fifth slot, while the general exception below goes in the fourth.
                        thisProcResult.Finalise(cacheKey, start, , , ex, )

                    Catch ex As Exception
                        thisProcResult.Finalise(cacheKey, start, , ex, , )

                    Finally
                        ' Set in Finally so that messages gathered before a failure are still
                        ' returned with the error.
                        thisProcResult.Information = _infoMessage
                        ' Connection is assigned only after OpenConn succeeds, so the handler is
                        ' detached only when it was actually attached.
                        If dbCommand.Connection IsNot Nothing Then
                            RemoveHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        End If
                        ' Process-related cache is expired whether or not the procedure succeeded.
                        CacheExpiry.ExpireProcessRelatedCache()
                        If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                        dbConnection.Dispose()
                    End Try

                    ' The outer Finally runs after this Return, so the indicator is hidden once
                    ' the result is complete.
                    Return thisProcResult
                Finally
                    APSV.HideDALHourGlass?.Invoke()
                End Try

            End Function

            ''' <summary>
            ''' Called for each info message on the connection while the handler is attached; it
            ''' adds one line per message.
            ''' </summary>
            Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
                _infoMessage.AppendLine(e.Message)
            End Sub
        End Class
    End Namespace
End Namespace

Namespace Silos.StocktakeAsset
Public Class API

    ''' <summary>
    ''' The credentials are used for the connections opened by both Get and Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    'internal as there are currently no subs to refresh the Cache
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeAsset"

    ''' <summary>
    ''' Same rule as the class above: exactly one item with the id gives True, and zero or
    ''' duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' First resolves the caller's username, then drops expired cache entries and searches the
    ''' rest. Only on a miss does it query the database, cache the table and finalise the result.
    ''' </summary>
    Public Function [Get](Optional StocktakeAssetID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

        ' The result is built up front so that every early return still carries the procedure and
        ' root names.
        Dim result As New CacheItem(StocktakeAssetID) With
                {
                .ProcName = "usp_GetStocktakeAsset",
                .RootName = "StocktakeAsset",
                .RootDisplayName = "StocktakeAsset"
                }

        ' Stays Nothing when no WebUID is given, and Finalise then receives no username.
        Dim strUsername As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            ' Web calls without a WebUID return at once, touching neither the cache nor the
            ' database.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                'required for compatability with sub and func unit testing
                Return result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            End If

            If WebUID.HasValue Then
                ' If the user lookup fails, its extended error message becomes this result's
                ' error.
                Dim cacheItemUser = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheItemUser.Success Then Return result.Finalise(strUsername,
                                                                         Nothing,
                                                                         cacheItemUser.ExtendedErrorMessage,
                                                                         Nothing,
                                                                         Nothing,
                                                                         False)
                ' Reads row 0, so a successful user lookup is expected to contain at least one
                ' row.
                strUsername = cacheItemUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' expire cache
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next
            'get cache
            For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending
                ' In both branches an item is taken only when ExactMatch reports that its
                ' StocktakeAssetID matches the requested value, and the first such item ends the
                ' search.
                If item.IsMaxRows Then
                    If Not item.StocktakeAssetID.ExactMatch(StocktakeAssetID) Then Continue For
                    result = item
                    Exit For
                Else
                    If item.StocktakeAssetID.ExactMatch(StocktakeAssetID) Then
                        result = item
                        Exit For
                    End If
                End If
            Next

            ' A MasterData of Nothing means no cached item was picked up, so the data must be
            ' fetched; a cache hit skips the database entirely.
            If result.MasterData Is Nothing Then
                'set parameters
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeAsset)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeAsset)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeAsset)

                'fetch database data
                Dim conn As New Framework.Connection
                Dim comm As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                ' The start time for Finalise is taken before the connection opens.
                Dim executionDateTicks As Long = Date.Now.Ticks

                result.Parameters = result.SQLParameters

                Try
                    ' The indicator is shown only when the database is actually queried; the outer
                    ' Finally hides it in every case.
                    APSV.ShowDALHourGlass?.Invoke
                    If Not conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then _
                    Throw New Exception(conn.ConnectionError)

                    comm = New SqlCommand With
                            {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                            }
                    comm.Parameters.AddRange(result.SQLParameters.ToArray)


                    da.SelectCommand = comm

                    ' BeginLoadData suspends notifications and constraint checks during the fill,
                    ' and EndLoadData turns them back on afterwards.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Oversized results are cut to MaxRows and flagged; for example, MaxRows 500
                    ' with 620 rows returned keeps the first 500 and sets IsMaxRows.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
                    End If

                    result.MasterData = dt

                    ' An entry is cached only after a successful fill, so failed queries are never
                    ' stored.
                    CacheItemList.Add(result)

                    'put the result in the web cache so it can be resued
                    Call result.Finalise(strUsername, executionDateTicks, Nothing, Nothing, Nothing, False)

                Catch sex As SqlException
                    ' On failure the method returns before the cache-hit path, and the Finally
                    ' still closes the connection and disposes the adapter.
                    Return result.Finalise(strUsername, executionDateTicks, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    Return result.Finalise(strUsername, executionDateTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' The result is checked after Finalise, so any failure that Finalise records stops
                ' the method here.
                If Not result.Success Then Return result
            End If


            ' This runs for cached hits as well, so a truncated cached table triggers the handler
            ' every time it is reused.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            Return result
        Finally
            ' Runs on every exit, including early returns where the indicator was never shown.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

    ''' <summary>
    ''' Checks the caller's identity and role permission, runs the save procedure, and returns the
    ''' StocktakeAssetID that the procedure writes back as ReturnValue.
    ''' </summary>
    Public Function Save(AssetID As Integer?,
                         AssetModelID As Integer?,
                         AssetSerialNo As String,
                         BadgeClientID As Integer?,
                         LabelClientID As Integer?,
                         ManufacturerID As Integer?,
                         ManufacturerSerialNo As String,
                         ManufactureYear As Integer?,
                         ModuleSerialNo As String,
                         StocktakeAssetID As Integer?,
                         StocktakeStockLocationID As Integer?,
                         FileRefID As Integer?,
                         ReSortParentStockLocationName As String,
                         ReSortStockLayerStockLocationName As String,
                         WebUID As Integer?,
                         ScreenConveyorModeID As Integer?) As ProcResult


        Dim params As New List(Of SqlParameter)
        Dim strUsername As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        'Add parameters
        Try

            params.Add(ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
            params.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
            params.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            params.Add(ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID))
            params.Add(ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID))
            params.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
            params.Add(ParameterHelper.CreateParameter("ManufacturerSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerSerialNo))
            params.Add(ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear))
            params.Add(ParameterHelper.CreateParameter("ModuleSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ModuleSerialNo))
            ' This is InputOutput so the procedure can write the asset id back; it is read after
            ' ExecuteNonQuery.
            params.Add(ParameterHelper.CreateParameter("StocktakeAssetID", SqlDbType.Int, ParameterDirection.InputOutput, StocktakeAssetID))
            params.Add(ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID))
            params.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            params.Add(ParameterHelper.CreateParameter("ReSortParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ReSortParentStockLocationName))
            params.Add(ParameterHelper.CreateParameter("ReSortStockLayerStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ReSortStockLayerStockLocationName))
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            params.Add(ParameterHelper.CreateParameter("ScreenConveyorModeID", SqlDbType.Int, ParameterDirection.Input, ScreenConveyorModeID))

            Dim result As New ProcResult With
            {
                .ProcName = "usp_SaveStocktakeAsset",
                .RootName = "StocktakeAsset",
                .Parameters = params,
                .ProcType = DAL.Constants.Enums.ProcType.SAVE
            }

            ' Same shortcut as Get: web calls without a WebUID return without any security check
            ' or save.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                'required for compatability with sub and func unit testing
                Return result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            End If

            If WebUID.HasValue Then
                Dim cacheItemUser = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheItemUser.Success Then Return result.Finalise(strUsername,
                                                                         Nothing,
                                                                         cacheItemUser.ExtendedErrorMessage,
                                                                         Nothing,
                                                                         Nothing,
                                                                         False)

                ' The username is read before the variable is reused below, which replaces the
                ' user row.
                strUsername = cacheItemUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                ' The variable now holds the role check for the user's role id, so the user row is
                ' no longer reachable through it.
                cacheItemUser = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, cacheItemUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

                If Not cacheItemUser.Success Then Return result.Finalise(strUsername,
                                                                         Nothing,
                                                                         cacheItemUser.ExtendedErrorMessage,
                                                                         Nothing,
                                                                         Nothing,
                                                                         False)

                ' A successful but empty role check means the user has no permission, and the save
                ' is refused with a message.
                If cacheItemUser.Data.IsEmpty Then Return result.Finalise(strUsername,
                                                                          Nothing,
                                                                          "The current user does not have role security permission to edit this data",
                                                                          Nothing,
                                                                          Nothing,
                                                                          False)


            End If

            ' The indicator is shown only after the security checks pass.
            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            Dim comm As SqlCommand
            Dim executionDateTicks As Long = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) Then _
                Throw New Exception(conn.ConnectionError)

                comm = New SqlCommand With
                    {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStocktakeAsset),
                            .CommandText = result.ProcName
                    }
                comm.Parameters.AddRange(params.ToArray)
                comm.ExecuteNonQuery()

                ' A DBNull output is thrown as an exception so the general Catch finalises the
                ' failure; otherwise the id becomes ReturnValue.
                If comm.Parameters("@StocktakeAssetID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for StocktakeAssetID")
                Else
                    result.ReturnValue = comm.Parameters("@StocktakeAssetID").Value
                End If

                ' Like Execute, this notification is sent only outside the web.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20789)

                Return result.Finalise(strUsername, executionDateTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                Return result.Finalise(strUsername, executionDateTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                Return result.Finalise(strUsername, executionDateTicks, Nothing, ex, Nothing, False)
            Finally
                ' Save-related cache is expired after the Return value is computed, whether the
                ' save succeeded or failed.
                Call CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

        Finally
            ' Hides the indicator on every exit, including the security returns that happen before
            ' it was shown.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace
