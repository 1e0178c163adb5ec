' Reads and saves asset service item records through stored procedures, and keeps read results in
' an in-memory cache owned by each API instance. Get first drops expired entries from
' CacheItemList and then looks for an entry whose AssetServiceItemID matches. Only on a miss does
' it open a connection with the stored credentials, fill a DataTable, trim it to the configured
' row limit and add the result to the cache. Save sends every field as a stored-procedure
' parameter, reads the key back from the in/out parameter and then calls the save-related cache
' expiry. Both methods stamp APSV.LastActivityDateTime and hide the hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetServiceItem
    Public Class API
        ''' <summary>
        ''' Connection details that Get and Save both pass to OpenConn; fixed at construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds every successful Get result. Expired entries leave only when the next Get starts,
        ''' not on a timer.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "AssetServiceItem"

        ''' <summary>
        ''' True when exactly one cached entry carries this CacheItemID, which Get sets from
        ''' DateTime.Now.Ticks when it fetches from the database; zero or several matches both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional AssetServiceItemID As System.Nullable(Of Int32) = Nothing) As CacheItem
            Dim errorMessage As String
            Dim CurrentProcedure As CacheItem
            ' A fresh item with no MasterData. If the cache search below finds no match, this same
            ' object is filled from the database and cached.
            CurrentProcedure = New CacheItem(AssetServiceItemID) With {.ProcName = "usp_GetAssetServiceItem", .RootName = "AssetServiceItem", .RootDisplayName = "AssetServiceItem"}
            errorMessage = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                '*** Expire old DB results***
                For n = 1 To CacheItemList.Count
                    ' The loop runs Count times, as read at its start. With the default queue
                    ' order of BlockingCollection, each pass takes the oldest entry and re-adds it
                    ' at the back only if it has not expired, so a list of 3 with one expired ends
                    ' with the 2 live ones.
                    Dim taken As CacheItem = Nothing
                    ' Stops early when there is nothing left to take.
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    If taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                '*** Retrieve valid cache item ***
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Entries are visited latest expiry first, so among several entries for the
                    ' same ID the most recently cached one wins. The first entry whose
                    ' AssetServiceItemID passes GeneralHelpers.ExactMatch against the argument
                    ' replaces CurrentProcedure.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.AssetServiceItemID, AssetServiceItemID) Then Continue For
                        CurrentProcedure = item
                        Exit For
                    Else
                        If Not GeneralHelpers.ExactMatch(item.AssetServiceItemID, AssetServiceItemID) Then Continue For
                        CurrentProcedure = item
                        Exit For
                    End If
                Next
                '*** If not in the cache then go get it! ***
                If CurrentProcedure.MasterData Is Nothing Then
                    '*** If we get to here then get from database here! ***
                    CurrentProcedure.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row limit come from the data layer's settings
                    ' for this procedure and are stored on the item, so a cached entry keeps the
                    ' values it was fetched with. CacheItemID, set just above from the clock
                    ' ticks, is the key that CacheExists looks up.
                    CurrentProcedure.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetServiceItem)
                    CurrentProcedure.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetServiceItem)
                    CurrentProcedure.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetServiceItem)
                    Dim connection As New Framework.Connection
                    Dim command As SqlCommand
                    Dim tempAdapter As New SqlDataAdapter()
                    Dim masterData As New DataTable
                    Dim startTime = DateTime.Now.Ticks

                    ' Parameters keeps a record of the arguments on the item. The command below
                    ' gets a second, separate list from another SQLParameters call, since one
                    ' SqlParameter cannot sit in two commands' collections.
                    CurrentProcedure.Parameters = CurrentProcedure.SQLParameters
                    Try
                        ' The hourglass is shown only on a database fetch, but it is hidden in the
                        ' outer Finally on every exit, cache hits included.
                        APSV.ShowDALHourGlass?.Invoke()
                        Dim isOpen = connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        ' A failed open becomes an ordinary Exception carrying the connection's
                        ' error text, which the general Catch below handles.
                        If Not isOpen Then Throw New Exception(connection.ConnectionError)
                        command = New SqlCommand With {.Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CurrentProcedure.QueryTimeout, .CommandText = CurrentProcedure.ProcName}

                        command.Parameters.AddRange(CurrentProcedure.SQLParameters.ToArray())
                        tempAdapter.SelectCommand = command
                        ' BeginLoadData suspends notifications, index upkeep and constraints while
                        ' Fill adds rows; EndLoadData turns them back on.
                        masterData.BeginLoadData()
                        tempAdapter.Fill(masterData)

                        masterData.EndLoadData()
                        Dim recCount = masterData.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' the first 500 rows are kept; 500 or fewer rows are kept unchanged. If
                        ' MaxRows is 0 and rows come back, Take yields nothing and CopyToDataTable
                        ' throws on an empty source, so the call ends in the general Catch.
                        If recCount > CurrentProcedure.MaxRows Then
                            CurrentProcedure.IsMaxRows = True
                            masterData = masterData.AsEnumerable().Take(CurrentProcedure.MaxRows).CopyToDataTable
                        End If

                        CurrentProcedure.MasterData = masterData
                        ' Reached only when Fill succeeded, so a failed query never enters the
                        ' cache and the next Get tries the database again.
                        CacheItemList.Add(CurrentProcedure)
                        ' The three Finalise calls differ only in which exception slot is filled:
                        ' none on success, the SqlException in the fifth argument, or any other
                        ' exception in the fourth.
                        CurrentProcedure.Finalise(errorMessage, startTime,,,, False)
                    Catch ex As SqlException
                        CurrentProcedure.Finalise(errorMessage, startTime,,, ex, False)
                    Catch ex As Exception
                        CurrentProcedure.Finalise(errorMessage, startTime,, ex,, False)
                    Finally
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        tempAdapter.Dispose()
                    End Try
                    ' On failure the item is returned at once, without the max-rows callback.
                    If Not CurrentProcedure.Success Then
                        Return CurrentProcedure
                    End If
                End If
                ' Also runs for cache hits, so a truncated result raises HandleDALIsMaxRows every
                ' time it is returned.
                If CurrentProcedure.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(CurrentProcedure)
                End If
                Return CurrentProcedure
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Every field goes to usp_SaveAssetServiceItem as a parameter, and the key comes back as
        ''' ReturnValue. Errors are not thrown to the caller: they are passed to Finalise and the
        ''' ProcResult is returned.
        ''' </summary>
        Public Function Save(
         ByVal AssetServiceItemID As System.Nullable(Of Int32),
         ByVal Notes As String,
         ByVal RepairSuccessYNAnswerID As System.Nullable(Of Int32),
         ByVal SoftwareCode As String,
         ByVal PostTestResultText As String,
         ByVal PreTestResultText As String,
         ByVal CompositeFailureCode As String,
         ByVal CannibalisePartsYNAnswerID As System.Nullable(Of Int32),
         ByVal SIMIMEINo As String,
Optional ClientID As System.Nullable(Of Int32) = Nothing
        ) As ProcResult

            Dim Parameters As New List(Of SqlParameter)()
            Dim procResult As ProcResult

            Dim errorMessage As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                ' InputOutput: the value sent in may be Nothing, and the procedure's output in
                ' this parameter is read back after execution.
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetServiceItemID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, AssetServiceItemID))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("Notes", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, Notes))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("RepairSuccessYNAnswerID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, RepairSuccessYNAnswerID))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SoftwareCode", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, SoftwareCode))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("PostTestResultText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, PostTestResultText))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("PreTestResultText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, PreTestResultText))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompositeFailureCode", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, CompositeFailureCode))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CannibalisePartsYNAnswerID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, CannibalisePartsYNAnswerID))
                Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SIMIMEINo", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, SIMIMEINo))
                procResult = New Framework.ProcResult With {.ProcName = "usp_SaveAssetServiceItem", .RootName = "AssetServiceItem", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.SAVE}
                APSV.ShowDALHourGlass?.Invoke()
                Dim connection As New Framework.Connection
                Dim command As SqlCommand
                Dim startTime = DateTime.Now.Ticks

                Try
                    Dim isOpen = connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    If Not isOpen Then Throw New Exception(connection.ConnectionError)
                    ' The timeout comes from the save procedure's own data-layer setting, not from
                    ' a cache item.
                    command = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAssetServiceItem), .CommandText = procResult.ProcName}
                    command.Parameters.AddRange(Parameters.ToArray())
                    command.ExecuteNonQuery()
                    ' A DBNull key after execution counts as a failure and goes to the general
                    ' Catch; otherwise the boxed integer is unboxed into ReturnValue.
                    If command.Parameters("@AssetServiceItemID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for AssetServiceItemID")
                    Else
                        procResult.ReturnValue = DirectCast(command.Parameters("@AssetServiceItemID").Value, Integer?)
                    End If
                    ' The data-layer cache expiry is recorded only when APSV.IsWeb is False.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16184)
                    procResult.Finalise(errorMessage, startTime,,,, False)
                Catch ex As SqlException
                    procResult.Finalise(errorMessage, startTime,,, ex, False)
                Catch ex As Exception
                    procResult.Finalise(errorMessage, startTime,, ex,, False)
                Finally
                    ' Runs whether the save succeeded or failed and before the connection closes,
                    ' so related caches are expired even after an error.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                End Try
                Return procResult
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
