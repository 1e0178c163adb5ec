' Serves stocktake stock location rows through a per-instance cache keyed by the requested id, and
' deletes a location by id. Get purges expired entries and reuses a live entry whose id matches.
' Otherwise it runs usp_GetStocktakeStockLocation with settings from APSV.DataLayer and caches the
' capped result. Delete runs usp_DeleteStocktakeStockLocation and saves a web cache expiry record
' for non-web callers. It calls CacheExpiry.ExpireDeleteRelatedCache in a Finally, so this runs
' even when the delete fails. Both methods report failures through their returned objects and
' bracket database work with the APSV hourglass callbacks.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace Silos.StocktakeStockLocation
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#Region "Caching"

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeStockLocation"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts matches across all entries, so only a single entry with that tick-based id
            ' gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Calling with no id leaves StocktakeStockLocationID as Nothing; that value is given to the
    ''' new item and compared against cached entries.
    ''' </summary>
    Public Function [Get](Optional StocktakeStockLocationID As System.Nullable(Of Integer) = Nothing) As CacheItem

        Dim itemResult As CacheItem = New CacheItem(StocktakeStockLocationID)
        itemResult.ProcName = "usp_GetStocktakeStockLocation"
        itemResult.RootName = "StocktakeStockLocation"
        itemResult.RootDisplayName = "StocktakeStockLocation"
        Dim currentControl As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try ' Ensure that the hourglass is hidden...

            ' Remove all expired cache items...

            For i As Integer = 1 To Me.CacheItemList.Count
                ' Each of the items counted at the start is taken once, and only those still in
                ' date are re-queued.
                Dim expiredItem As CacheItem = Nothing
                If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(expiredItem)
            Next

            ' Get the item from the cache...

            For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' Both branches apply the same ExactMatch test, so truncated and complete entries
                ' are reused on the same terms. Among them, the first match in latest-expiry order
                ' wins.
                If cachedItem.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then
                        itemResult = cachedItem
                        Exit For
                    End If

                Else

                    If GeneralHelpers.ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then
                        itemResult = cachedItem
                        Exit For
                    End If

                End If

            Next

            ' If there is no cache item, go get it...

            If itemResult.MasterData Is Nothing Then

                ' Set the default itemResult properites...

                itemResult.CacheItemID = Date.Now.Ticks
                ' With no match the new item's MasterData is Nothing, so this procedure's settings
                ' are loaded and the query runs.
                itemResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStocktakeStockLocation)
                itemResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStocktakeStockLocation)
                itemResult.MaxRows = APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetStocktakeStockLocation)

                Dim connection As New Connection
                Dim command As SqlCommand
                Dim da As SqlDataAdapter = New SqlDataAdapter
                Dim dt As DataTable = New DataTable
                Dim sqlDuration As Long = Date.Now.Ticks
                ' The command receives the array from a separate SQLParameters call, not from this
                ' stored list.
                itemResult.Parameters = itemResult.SQLParameters

                Try

                    ' Open up the database connection...

                    APSV.ShowDALHourGlass?.Invoke()
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    ' Create the command object...

                    command = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = itemResult.QueryTimeout,
                        .CommandText = itemResult.ProcName
                    }

                    command.Parameters.AddRange(itemResult.SQLParameters.ToArray)

                    ' Fill the data table...

                    da.SelectCommand = command

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Set IsMaxRows if we have returned the maximum number of rows...

                    Dim count As Integer = dt.Rows.Count
                    ' Example: with MaxRows 100 and 120 rows read, rows 1 to 100 are kept in read
                    ' order. The item is flagged, which later triggers the max-rows handler.
                    If count > itemResult.MaxRows Then
                        itemResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(itemResult.MaxRows).CopyToDataTable
                    End If

                    ' Set the MasterData result...

                    itemResult.MasterData = dt

                    ' Add the item to the cache...

                    Me.CacheItemList.Add(itemResult)

                    ' The entry is cached before Finalise and only on the success path, so failed
                    ' fetches leave nothing behind.
                    itemResult.Finalise(currentControl,
                                        sqlDuration)

                Catch exSql As SqlException

                    itemResult.Finalise(currentControl,
                                        sqlDuration,
                                        , , exSql)

                Catch ex As Exception

                    itemResult.Finalise(currentControl,
                                        sqlDuration,
                                        , ex)

                Finally

                    ' Cleanup runs whatever the outcome, so each fetch opens and releases its own
                    ' connection.
                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()

                    da.Dispose()

                End Try

                ' Failure returns early; only successful fetches and cache hits reach the max-rows
                ' handler.
                If Not itemResult.Success Then Return itemResult

            End If

            If itemResult.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(itemResult)
            End If

            Return itemResult

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#Region "Delete"

    ''' <summary>
    ''' Delete a StocktakeStockLocation record, via usp_DeleteStocktakeStockLocation
    ''' </summary>
    ''' <returns>ProcResult object</returns>
    Public Function Delete(
        StocktakeStockLocationID As Integer?) _
    As ProcResult

        ' The id becomes a single Int input parameter. Errors while building it or the result are
        ' not caught here; they reach the caller after the outer Finally runs the hide callback.
        Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim currentControl As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' Set up the parameters...

            parameters.Add(ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID))

            ' The same parameter list is stored on the result and later added to the command.
            Dim result As ProcResult = New ProcResult() With {
                .ProcName = "usp_DeleteStocktakeStockLocation",
                .RootName = "StocktakeStockLocation",
                .Parameters = parameters,
                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.DELETE
            }

            ' Show to the user that the system is busy...

            APSV.ShowDALHourGlass?.Invoke()

            ' Open the database connection...

            Dim connection As New Connection
            Dim sqlDuration As Long = Date.Now.Ticks

            Try

                ' A failed open becomes an exception carrying the connection's error text, so the
                ' general catch finalises it.
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                ' Create the command object...

                Dim command As SqlCommand = New SqlCommand() With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_DeleteStocktakeStockLocation),
                    .CommandText = result.ProcName
                }

                command.Parameters.AddRange(parameters.ToArray)

                ' No result set is read; an error raised by the procedure surfaces as a
                ' SqlException and goes to the first catch.
                command.ExecuteNonQuery()

                ' Update the DBWebCacheExpiry table to indicate that this data is expired...

                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20771)

                ' Reached only when the delete ran without throwing and, for non-web callers, the
                ' expiry record was saved; a failure in that save is finalised as an error.
                result.Finalise(currentControl,
                                sqlDuration)

            Catch exSql As SqlException

                ' SqlException is caught ahead of the general handler, which would otherwise
                ' receive it first.
                result.Finalise(currentControl,
                                sqlDuration,
                                , , exSql)

            Catch ex As Exception

                result.Finalise(currentControl,
                                sqlDuration,
                                , ex)

            Finally

                ' Runs on success and failure alike, before the connection closes, so related
                ' caches are expired even when nothing was deleted.
                CacheExpiry.ExpireDeleteRelatedCache()

                If connection IsNot Nothing Then
                    connection.CloseConn()
                End If
                connection.Dispose()

            End Try

            ' The result is returned inside the outer Try, so the hide callback still runs
            ' afterwards.
            Return result

        Finally

            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace
