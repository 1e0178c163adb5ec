' Serves stock-layer and stock-location editor data for a sales order line through an in-memory
' cache held by each API instance. Get refuses web calls that have no user ID, resolves the web
' user's name for logging, and sweeps out expired entries. It then reuses the newest-expiring
' cached item whose SalesOrderLineID matches. Otherwise it runs the stored procedure, trims the
' result to the configured row limit, caches it and finalises it. On success it returns the cached
' instance itself, with no row-security filter and no copy step.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_StockLayerStockLocationEditor
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every call on this instance; it grows only through successful fills and shrinks
    ''' only through the expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_StockLayerStockLocationEditor"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one entry carries this ID; zero or several matches give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional SalesOrderLineID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        ' Stays the result unless a cached entry matches. Its MasterData remaining Nothing is what
        ' sends the call to the database.
        Dim _cacheItem As CacheItem = New CacheItem(SalesOrderLineID)
        _cacheItem.ProcName = "usp_GetSalesOrderLine_StockLayerStockLocationEditor"
        _cacheItem.RootName = "SalesOrderLine_StockLayerStockLocationEditor"
        _cacheItem.RootDisplayName = "SalesOrderLine_StockLayerStockLocationEditor"
        Dim webUserName As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try

            'if web and no WebUID passed, then fail
            If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
                ' In web mode with no user, the call ends here, before any lookup, with the last
                ' Finalise flag set.
                _cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _cacheItem
            End If

            'get the webUsername (only for logging)
            If WebUID.HasValue Then
                Dim response As DAL.Framework.CacheItem

                response = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not response.Success Then
                    _cacheItem.Finalise(webUserName, Nothing, response.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _cacheItem
                End If

                ' The name comes from the first row and is passed only to Finalise.
                webUserName = response.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'remove expired items from cache
            For i As Integer = 1 To CacheItemList.Count
                ' Count take-and-re-add passes cycle the queue once, leaving unexpired items in
                ' place and discarding expired ones.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            'default to max. cache item
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                'if cache item is not for unlimited rows and ids specified, ensure ids and maxrows match
                If item.IsMaxRows Then

                    'exact match on ids only
                    If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then _
                        _cacheItem = item : Exit For

                Else

                    ' Nothing is filtered after the lookup, so an item is reused only on an
                    ' ExactMatch of SalesOrderLineID; truncated and complete items are treated
                    ' alike.
                    If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) _
                    Then _cacheItem = item : Exit For

                End If
            Next

            'if no cache item found for params - go to database to create one ...
            If _cacheItem.MasterData Is Nothing Then

                ' The tick count at fetch time becomes the ID that CacheExists searches for.
                _cacheItem.CacheItemID = Date.Now.Ticks
                _cacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_StockLayerStockLocationEditor)
                _cacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_StockLayerStockLocationEditor)
                _cacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_StockLayerStockLocationEditor)

                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                Dim connectionTicks As Long = Date.Now.Ticks
                ' SQLParameters creates a new list on each read. A SqlParameter can belong to only
                ' one command's collection, so the command gets a set separate from the stored
                ' one.
                _cacheItem.Parameters = _cacheItem.SQLParameters

                Try

                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                    ' A failed open becomes an exception carrying ConnectionError, which the
                    ' general catch finalises.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _cacheItem.QueryTimeout, .CommandText = _cacheItem.ProcName}
                    cmd.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim Rows As Integer = dt.Rows.Count
                    ' With no MaxRows value the comparison is not True and no rows are dropped.
                    ' For example, 500 rows with MaxRows 200 sets IsMaxRows and keeps the first
                    ' 200.
                    If Rows > _cacheItem.MaxRows _
                    Then _cacheItem.IsMaxRows = True : dt = dt.AsEnumerable.Take(_cacheItem.MaxRows.Value).CopyToDataTable
                    _cacheItem.MasterData = dt
                    ' Added to the cache only once the fill has succeeded; failed items are never
                    ' cached.
                    CacheItemList.Add(_cacheItem)

                    _cacheItem.Finalise(webUserName, connectionTicks, Nothing, Nothing, Nothing, False)

                Catch sex As SqlClient.SqlException

                    'added webuser caller - but not user ...
                    _cacheItem.Finalise(webUserName, connectionTicks, Nothing, Nothing, sex, False)

                Catch ex As Exception

                    'added webuser caller - but not user ...
                    _cacheItem.Finalise(webUserName, connectionTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs whatever the outcome, releasing the connection and the adapter.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed item goes back to the caller uncached, holding the details Finalise
                ' recorded.
                If Not _cacheItem.Success Then _
                Return _cacheItem

            End If

            If _cacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(_cacheItem)
            End If

            ' Callers receive the cached instance itself, so changes to its MasterData are seen by
            ' later calls that reuse it.
            Return _cacheItem

        Finally
            ' Hides the hourglass on every exit path, including the early returns.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace
