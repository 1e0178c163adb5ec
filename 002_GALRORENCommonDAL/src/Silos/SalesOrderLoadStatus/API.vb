' Serves the sales order load status list through a cache held by each instance, with no query
' parameters. Get removes expired entries and then takes the unexpired item with the latest
' expiry, if there is one. Only when no entry is left does it run usp_GetSalesOrderLoadStatus,
' trim the rows to the configured maximum, and cache the result. There is no user lookup or row
' filtering, and the cached item itself is returned.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Namespace Silos.SalesOrderLoadStatus
    Public Class API
        ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLoadStatus"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the given CacheItemID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function [Get]() As CacheItem


            ' Set metadata
            Dim resultItem As CacheItem = New CacheItem() With {.ProcName = "usp_GetSalesOrderLoadStatus",
                                                                                               .RootName = "SalesOrderLoadStatus",
                                                                                               .RootDisplayName = "SalesOrderLoadStatus"}
            ' This stays Nothing throughout because this silo has no user parameter, so every
            ' Finalise call here passes no username.
            Dim currentUsername As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ' Delete any expired items from cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim activeCacheItem As CacheItem = Nothing
                    ' Each item is taken once for the starting count, and only unexpired items are
                    ' re-added.
                    If CacheItemList.TryTake(activeCacheItem) AndAlso activeCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(activeCacheItem)
                Next

                ' Search cache in reverse time order for match.
                '  Reasoning being, latest cache item is most likely to match.
                '  Break out of loop as soon as first match found.
                For Each activeCacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A cache item will match only if;
                    ' 1. All of it's own parameters are matched (if it has any)
                    ' Or
                    ' 2. All of it's own parameters are matched but with a specific range (i.e, it's a subset of)
                    resultItem = activeCacheItem
                    ' Any unexpired item matches because there are no parameters to compare, so
                    ' the first one in descending expiry order wins.
                    Exit For
                Next
                ' First store in the client cache
                If resultItem.MasterData Is Nothing Then


                    'Populate Metadata
                    resultItem.CacheItemID = Date.Now.Ticks
                    ' A MaxRows of Nothing makes the row-limit comparison false, so nothing is
                    ' trimmed.
                    resultItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLoadStatus)
                    resultItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLoadStatus)
                    resultItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLoadStatus)


                    'Call Procedure
                    Dim connection As New Connection()
                    Dim sqlCommand As SqlCommand
                    Dim sdpAdapter As New SqlDataAdapter
                    Dim dTable As New DataTable
                    Dim CallStartDate As Long = Date.Now.Ticks
                    ' The parameter list comes from this silo's CacheItem, and the same property
                    ' is read again for the command.
                    resultItem.Parameters = resultItem.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open raises a general exception, which is handled by the second
                        ' catch.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        sqlCommand = New SqlCommand With {.Connection = connection.Conn,
                                                          .CommandType = CommandType.StoredProcedure,
                                                          .CommandTimeout = resultItem.QueryTimeout,
                                                          .CommandText = resultItem.ProcName}
                        sqlCommand.Parameters.AddRange(resultItem.SQLParameters.ToArray)

                        sdpAdapter.SelectCommand = sqlCommand
                        dTable.BeginLoadData()
                        sdpAdapter.Fill(dTable)
                        dTable.EndLoadData()
                        Dim returnedRows = dTable.Rows.Count
                        If returnedRows > resultItem.MaxRows Then
                            resultItem.IsMaxRows = True
                            ' Example: with MaxRows 50 and 80 returned rows, the first 50 are kept
                            ' and IsMaxRows is set.
                            dTable = dTable.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
                        End If
                        resultItem.MasterData = dTable
                        ' Only results that were filled successfully reach the cache.
                        CacheItemList.Add(resultItem)
                        resultItem.Finalise(currentUsername, CallStartDate)

                    Catch ex1 As SqlException
                        resultItem.Finalise(currentUsername, CallStartDate, Nothing, Nothing, ex1)
                    Catch ex2 As Exception
                        resultItem.Finalise(currentUsername, CallStartDate, Nothing, ex2)
                    Finally
                        If connection IsNot Nothing Then
                            connection.CloseConn()
                        End If
                        connection.Dispose()
                        sdpAdapter.Dispose()
                    End Try

                    ' Failures return here, skipping the max rows callback.
                    If Not resultItem.Success Then
                        Return resultItem
                    End If
                End If

                ' Display Max Rows warning to user if applicable
                If resultItem.IsMaxRows Then
                    ' This also fires on cache hits when the cached item was truncated.
                    APSV.HandleDALIsMaxRows?.Invoke(resultItem)
                End If

                ' Return requested rows
                Return resultItem
            Finally
                ' Hides the hourglass on every exit, including cache hits, where it was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
