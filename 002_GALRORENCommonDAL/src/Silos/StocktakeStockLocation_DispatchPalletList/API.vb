' Reads the stocktake stock location list for dispatch pallets and keeps each query result in an
' in-memory cache, so repeated requests can be answered without going back to the database. Get
' first drops expired entries, then looks for a usable cached entry. Only on a miss does it run
' the stored procedure, trim the result to the configured row limit and add it to CacheItemList.
' Successful paths end in CacheItem.ApplyLinq, which narrows the rows to the requested stock
' location name and returns a new item rather than the cached object. CacheExists lets callers
' test whether an id is still cached.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeStockLocation_DispatchPalletList
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by all Get calls on this instance; BlockingCollection allows the concurrent take
        ''' and add that the flush loop relies on.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StocktakeStockLocation_DispatchPalletList"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Exactly one match is required; duplicates give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal StockLocationName As String = Nothing,
                              Optional ByVal StocktakeID As System.Nullable(Of Integer) = Nothing) As CacheItem

            'get requested item, if available
            Dim cacheItem As New CacheItem(StockLocationName, StocktakeID)
            'set a few details so that if it errors we can at least send some details to tblQueryLog
            cacheItem.ProcName = "usp_GetStocktakeStockLocation_DispatchPalletList"
            cacheItem.RootName = "StocktakeStockLocation_DispatchPalletList"
            cacheItem.RootDisplayName = "StocktakeStockLocation_DispatchPalletList"
            Dim cacheItemJson As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try

                'flush expired cacheItems for x list AND y item
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                'get latest valid cache
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated result holds only the first MaxRows rows of that exact query, so
                    ' it is reused only when both the location name and the stocktake ID match
                    ' exactly.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) _
                            AndAlso GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        ' A complete result cached with no location name covers every location of
                        ' the stocktake, so it can serve any requested name and ApplyLinq filters
                        ' it later. For example, once Get(Nothing, 7) is cached, Get("A", 7)
                        ' reuses it instead of querying.
                        If item.StockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) Then
                            If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                                cacheItem = item
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' Miss: give the new entry a tick-based ID and read its timeout, cache expiry and
                ' row limit for this procedure.
                If cacheItem.MasterData Is Nothing Then
                    'get details for filtering query
                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_DispatchPalletList)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_DispatchPalletList)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_DispatchPalletList)

                    Dim _conn As New Framework.Connection
                    Dim _sqlComm As Microsoft.Data.SqlClient.SqlCommand
                    Dim _sqlDataAdaptor As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim _datatable As New System.Data.DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    ' Stores on the item the same parameter list that is sent to the procedure.
                    cacheItem.Parameters = cacheItem.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(_conn.ConnectionError)
                        End If

                        _sqlComm = New Microsoft.Data.SqlClient.SqlCommand With {
                            .Connection = _conn.Conn,
                            .CommandType = Data.CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }
                        _sqlComm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        _sqlDataAdaptor.SelectCommand = _sqlComm
                        'Begin Load data
                        _datatable.BeginLoadData()
                        _sqlDataAdaptor.Fill(_datatable)
                        _datatable.EndLoadData()
                        'Handle max rows
                        Dim rowCount As Integer = _datatable.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, only the first 500 are
                        ' kept and IsMaxRows is set, which limits later reuse to exact matches.
                        ' With no limit all rows are kept.
                        If cacheItem.MaxRows IsNot Nothing Then
                            If rowCount > cacheItem.MaxRows Then
                                cacheItem.IsMaxRows = True
                                _datatable = _datatable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                            End If
                        End If
                        cacheItem.MasterData = _datatable
                        ' Reached only after a successful fill and before Finalise; a failed query
                        ' never gets here, so failures are not cached.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(cacheItemJson, startTicks, Nothing, Nothing, Nothing, False)
                    Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                        cacheItem.Finalise(cacheItemJson, startTicks, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        cacheItem.Finalise(cacheItemJson, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        _conn?.CloseConn()
                        _conn.Dispose()
                        _sqlDataAdaptor.Dispose()
                    End Try
                    ' On failure the item is returned as is, without filtering or the max-rows
                    ' callback.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If
                If cacheItem.IsMaxRows Then
                    ' Lets the host react to a truncated list, whether it came from the cache or a
                    ' fresh query.
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' Filters by the requested name, not the cached entry's name, which matters when
                ' an unnamed full list was reused.
                Return cacheItem.ApplyLinq(StockLocationName)

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
