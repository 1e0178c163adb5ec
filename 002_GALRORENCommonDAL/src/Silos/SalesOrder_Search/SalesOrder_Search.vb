' Caches sales order search results keyed by search text, optional client and order ids, and four
' boolean filters. API.Get purges expired items and then looks for a cached item that can serve
' the request. Items cut at MaxRows must match every argument exactly, while complete items may
' also serve requests narrower than the ones they were built for. On a miss it runs the procedure
' and caches the result. Every successful path returns the item through ApplyLinq with the filter
' arguments.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_Search

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' The cache is per API instance. It is shared across calls and threads and rotated by the
        ''' purge loop in Get.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_Search"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only for exactly one item with this id, so duplicates read as absent.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Function [Get](
         Optional ByVal DBSearchText As String = Nothing,
         Optional ByVal ConsignmentClientID As Integer? = Nothing,
         Optional ByVal SalesOrderID As Integer? = Nothing,
         Optional ByVal IsUnconfirmed As Boolean = False,
         Optional ByVal IsIncoming As Boolean = False,
         Optional ByVal IsSeparate As Boolean = False,
         Optional ByVal IsNotFullyInvoiced As Boolean = False
        ) As CacheItem

            ' create a cache item to look for or add...
            Dim cacheResult As New CacheItem(DBSearchText, ConsignmentClientID, SalesOrderID, IsUnconfirmed, IsIncoming, IsSeparate, IsNotFullyInvoiced)
            cacheResult.ProcName = "usp_GetSalesOrder_Search"
            cacheResult.RootName = "SalesOrder_Search"
            cacheResult.RootDisplayName = "SalesOrder_Search"
            Dim errorText As String = Nothing

            ' Set on every call, hits included.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' tidy up (remove all expired cache items)
                For i As Integer = 1 To Me.CacheItemList.Count
                    ' The loop runs once for each item present at its start. Each item is taken
                    ' and re-added only if it is still unexpired, which drops expired items and
                    ' cycles live ones. AndAlso guards against a failed TryTake.
                    Dim item As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
                Next

                ' search for match based on passed params

                For Each item In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    ' A max-rows item holds only part of its rows, so it may serve a request only
                    ' when all seven arguments match exactly. Otherwise it would stand in for rows
                    ' it never kept.
                    If item.IsMaxRows Then
                        ' if the item has reached max rows, search only on specific parameters
                        If Not (
                     GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                     GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso
                     GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso
                     GeneralHelpers.ExactMatch(item.IsUnconfirmed, IsUnconfirmed) AndAlso
                     GeneralHelpers.ExactMatch(item.IsIncoming, IsIncoming) AndAlso
                     GeneralHelpers.ExactMatch(item.IsSeparate, IsSeparate) AndAlso
                     GeneralHelpers.ExactMatch(item.IsNotFullyInvoiced, IsNotFullyInvoiced)
                     ) Then
                            Continue For
                        End If
                        cacheResult = item
                        Exit For

                    Else
                        ' For complete items the search text must be equal, but each other filter
                        ' only has to match where the cached item set it. A Nothing id or a False
                        ' flag on the item means it was fetched without that filter and so holds a
                        ' superset.
                        If item.DBSearchText = DBSearchText Then
                            If (item.ConsignmentClientID Is Nothing) OrElse (GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) Then
                                If (item.SalesOrderID Is Nothing) OrElse (GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) Then
                                    ' Example: a cached item with IsIncoming False serves a
                                    ' request with IsIncoming True. A cached item with IsIncoming
                                    ' True does not serve a request with False. The same rule
                                    ' holds for the other three flags.
                                    If (Not (item.IsUnconfirmed)) OrElse (item.IsUnconfirmed = IsUnconfirmed) Then
                                        If (Not (item.IsIncoming)) OrElse (item.IsIncoming = IsIncoming) Then
                                            If (Not (item.IsSeparate)) OrElse (item.IsSeparate = IsSeparate) Then
                                                If (Not (item.IsNotFullyInvoiced)) OrElse (item.IsNotFullyInvoiced = IsNotFullyInvoiced) Then
                                                    cacheResult = item
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' MasterData is Nothing only on the new candidate, because cached items always got
                ' data before being added.
                If cacheResult.MasterData Is Nothing Then

                    ' The tick id lets CacheExists find this item. Timeout, expiry and row limit
                    ' come per procedure from the data layer.
                    cacheResult.CacheItemID = Date.Now.Ticks
                    cacheResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_Search)
                    cacheResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_Search)
                    cacheResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_Search)

                    Dim conn As New Connection
                    Dim sqlComm As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim queryStartTicks As Long = Date.Now.Ticks
                    ' A separate parameter set is recorded on the item, because each SqlParameter
                    ' may sit in only one command's collection. SQLParameters builds fresh ones on
                    ' each read.
                    cacheResult.Parameters = cacheResult.SQLParameters
                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A False from OpenConn becomes an exception so that the general Catch
                        ' finalises the item with the connection error.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        sqlComm = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheResult.QueryTimeout,
                            .CommandText = cacheResult.ProcName
                        }
                        sqlComm.Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                        adapter.SelectCommand = sqlComm

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count

                        ' Example: MaxRows 1000 with 1200 rows returned keeps the first 1000 and
                        ' sets IsMaxRows. That flag limits later reuse to exact matches.
                        If rowCount > cacheResult.MaxRows Then
                            cacheResult.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable
                        End If

                        cacheResult.MasterData = dt

                        ' Only results that filled without error are cached, so failed searches
                        ' are retried on the next call.
                        Me.CacheItemList.Add(cacheResult)

                        ' finalise success
                        cacheResult.Finalise(errorText, queryStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' finalise SQL exception
                        cacheResult.Finalise(errorText, queryStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        ' finalise general exception
                        cacheResult.Finalise(errorText, queryStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection and adapter are released on success and on failure alike.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed item returns early, skipping both the max-rows callback and
                    ' ApplyLinq.
                    If Not cacheResult.Success Then
                        Return cacheResult
                    End If

                End If

                ' Raised for fresh and cached truncated results alike.
                If cacheResult.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheResult)
                End If

                ' Cached items may have been fetched with broader filters, so the requested filter
                ' values go to ApplyLinq on every return path except failure.
                Return cacheResult.ApplyLinq(ConsignmentClientID, SalesOrderID, IsUnconfirmed, IsIncoming, IsSeparate, IsNotFullyInvoiced)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class

    Public Class CacheExpiry
    End Class

End Namespace
