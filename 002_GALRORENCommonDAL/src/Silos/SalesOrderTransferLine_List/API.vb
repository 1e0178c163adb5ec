' Applies the same cache-then-query flow to usp_GetSalesOrderTransferLine_List, keyed on both
' SalesOrderID and AssetTypeID. A complete cached result fetched with no AssetTypeID can answer a
' request for any AssetTypeID on the same sales order. A truncated result needs both keys to match
' exactly. Whether the data came from the cache or the database, it is returned through
' item.ApplyLinq with the requested AssetTypeID.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLine_List

    Public Class API

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only for exactly one entry with this ID; entries created in the same tick
                ' share an ID and give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Pruned, searched and added to by every Get on this instance; the concurrent collection
        ''' allows this without an outside lock.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderTransferLine_List"
        ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional SalesOrderID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing) As CacheItem

            ' Both keys go on the new item, so a miss caches it under the exact pair requested.
            Dim item As CacheItem = New CacheItem(SalesOrderID, AssetTypeID) With {
                .ProcName = "usp_GetSalesOrderTransferLine_List",
                .RootName = "SalesOrderTransferLine_List",
                .RootDisplayName = "SalesOrderTransferLine_List"
            }
            Dim warningMessage As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                'REMOVE all expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim cacheItem As CacheItem = Nothing
                    ' Each item present at the start is taken once and re-added only if unexpired;
                    ' expired entries simply drop out.
                    If CacheItemList.TryTake(cacheItem) AndAlso cacheItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cacheItem)
                Next

                For Each cacheItem As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If cacheItem.IsMaxRows = True Then
                        ' A truncated set may lack rows of the requested asset type, so reuse
                        ' needs an exact match on both keys.
                        If GeneralHelpers.ExactMatch(cacheItem.SalesOrderID, SalesOrderID) AndAlso GeneralHelpers.ExactMatch(cacheItem.AssetTypeID, AssetTypeID) Then
                            item = cacheItem
                            Exit For
                        End If
                    Else
                        ' For example, a full cached result for (10, Nothing) answers a request
                        ' for (10, 4), but a cached (10, 7) does not. If that (10, Nothing) result
                        ' had been truncated, the branch above would miss and the database would
                        ' be queried.
                        If GeneralHelpers.ExactMatch(cacheItem.SalesOrderID, SalesOrderID) AndAlso (cacheItem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.AssetTypeID, AssetTypeID)) Then
                            item = cacheItem
                            Exit For
                        End If
                    End If
                Next

                If item.MasterData Is Nothing Then

                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_List)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_List)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_List)
                    Dim connectionService As New Connection()
                    Dim command As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim data As New DataTable
                    Dim startTickCount As Long = DateTime.Now.Ticks

                    ' SQLParameters creates new parameter objects on each read, so the command
                    ' below never shares objects with item.Parameters.
                    item.Parameters = item.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If connectionService.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(connectionService.ConnectionError)
                        End If

                        command = New SqlClient.SqlCommand() With {.Connection = connectionService.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        adapter.SelectCommand = command

                        data.BeginLoadData()
                        adapter.Fill(data)
                        data.EndLoadData()

                        Dim intFetchedRows As Integer = data.Rows.Count

                        ' Rows beyond MaxRows are dropped and the item is flagged, which also
                        ' makes the exact-key rule above apply to it later.
                        If intFetchedRows > item.MaxRows Then
                            item.IsMaxRows = True
                            data = data.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        item.MasterData = data
                        ' Only successful fills are cached; after an exception the next call
                        ' queries again.
                        CacheItemList.Add(item)

                        item.Finalise(warningMessage, startTickCount)

                    Catch sqlException As SqlClient.SqlException
                        item.Finalise(warningMessage, startTickCount, , , sqlException)
                    Catch exception As Exception
                        item.Finalise(warningMessage, startTickCount, , exception)
                    Finally
                        If Not connectionService Is Nothing Then
                            connectionService.CloseConn()
                        End If
                        connectionService.Dispose()
                        adapter.Dispose()
                    End Try


                    ' Failures return the raw item before the max-rows callback and ApplyLinq.
                    If item.Success = False Then
                        Return item
                    End If

                End If

                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

                ' ApplyLinq receives the requested AssetTypeID, not the cached item's key, so the
                ' same cached entry can serve different asset types.
                Return item.ApplyLinq(AssetTypeID)

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry


    End Class

End Namespace
