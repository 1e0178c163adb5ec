Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Literals
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_Dispatched_ReportList
''' <summary>
''' Loads already-dispatched counts per asset type for a sales order and caches each result in this
''' instance's own list, so separate instances never share entries.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_Dispatched_ReportList"

    ''' <summary>
    ''' This is True only when exactly one entry has the ID, so two entries created in the same tick
    ''' both report False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim _CacheItem As CacheItem = New CacheItem(SalesOrderID) With {.ProcName = "usp_GetSalesOrderLine_Dispatched_ReportList", .RootName = "SalesOrderLine_Dispatched_ReportList", .RootDisplayName = "SalesOrderLine_Dispatched_ReportList"}
        Dim _ConnError As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        Try
            ' If a get is called then clean up any old stuff in the cache
            ' First dispose of any old data and remove from the cache

            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Now check the cache for a match
            For Each cachedItem In From CI In CacheItemList Order By CI.ExpiryDateTime Descending
                'If the cache item is a Maximum Rows Cache Item, then it will only be usefull if the passed search parameters
                'Are an exact match to the parameters of the Maximum Rows CacheItem.
                If cachedItem.IsMaxRows Then
                    If Not ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then Continue For
                    _CacheItem = cachedItem
                    Exit For
                End If

                'If the parameters of the cache item equal the current parameter set then do not execute the qry
                If ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                    _CacheItem = cachedItem
                    Exit For
                End If
            Next

            'If we've found a data/meta cache item use it, otherwise execute a query
            If _CacheItem.MasterData Is Nothing Then
                ' This is the tick count at load time, in 100-nanosecond units, and it is the key
                ' that CacheExists looks up.
                _CacheItem.CacheItemID = Date.Now.Ticks
                _CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Dispatched_ReportList)
                _CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Dispatched_ReportList)
                _CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Dispatched_ReportList)

                Using conn As New Connection
                    Using SQLAdapter As New SqlDataAdapter
                        Dim CacheData As DataTable = New DataTable
                        Dim startTicks As Long = Date.Now.Ticks
                        _CacheItem.Parameters = _CacheItem.SQLParameters
                        Try
                            APSV.ShowDALHourGlass?.Invoke()

                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                ' A failed open is raised as an exception so that it reaches
                                ' Finalise through the same catch as query errors.
                                Throw New Exception(conn.ConnectionError)
                            End If

                            Dim SQLCmd As New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = _CacheItem.QueryTimeout,
                                .CommandText = _CacheItem.ProcName}

                            ' SQLParameters builds new objects on each read, because a
                            ' SqlParameter already held by another collection cannot be added
                            ' here.
                            SQLCmd.Parameters.AddRange(_CacheItem.SQLParameters.ToArray)

                            SQLAdapter.SelectCommand = SQLCmd

                            CacheData.BeginLoadData()
                            SQLAdapter.Fill(CacheData)
                            CacheData.EndLoadData()
                            Dim rowCount As Integer = CacheData.Rows.Count
                            ' When MaxRows is null this comparison is false and nothing is capped.
                            ' With MaxRows 500, a result of 501 rows is cut to 500 and flagged,
                            ' while exactly 500 rows are not flagged.
                            If rowCount > _CacheItem.MaxRows Then
                                ' The flag stays on the cached item, so the max-rows handler fires
                                ' again on every cache hit.
                                _CacheItem.IsMaxRows = True
                                CacheData = CacheData.AsEnumerable.Take(_CacheItem.MaxRows.Value).CopyToDataTable
                            End If
                            _CacheItem.MasterData = CacheData
                            ' Only successful loads reach this line, so a failed query is run
                            ' again on the next call.
                            CacheItemList.Add(_CacheItem)
                            _CacheItem.Finalise(_ConnError, startTicks, Nothing, Nothing, Nothing, False)

                        Catch SQLEx As SqlException
                            _CacheItem.Finalise(_ConnError, startTicks, Nothing, Nothing, SQLEx, False)
                        Catch ex As Exception
                            _CacheItem.Finalise(_ConnError, startTicks, Nothing, ex, Nothing, False)
                        Finally
                            conn.CloseConn()
                        End Try

                        'Force an exit if we cannot get the initial data
                        If Not _CacheItem.Success Then Return _CacheItem
                    End Using
                End Using
            End If

            ' Dispatch 'MaxRows' event if IsMaxRows=True
            If _CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(_CacheItem)

            Return _CacheItem
        Finally
            ' This runs on every exit, including the early failure return and cache hits where the
            ' hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
