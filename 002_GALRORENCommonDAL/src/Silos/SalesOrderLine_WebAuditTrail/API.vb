' Answers requests for sales order line web audit trail rows and keeps stored procedure results in
' an in-memory cache held by each instance. Get resolves the web user to a username, removes
' expired cache entries, and then looks for a cached item whose AssetID and SalesOrderLineID can
' cover the request. On a miss it runs usp_GetSalesOrderLine_WebAuditTrail, trims the rows to the
' configured maximum, and caches the result before finalising it. Every successful path ends with
' CacheItem.ApplyLinq, which returns a new item filtered to the requested line and to the user's
' permitted clients.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Namespace Silos.SalesOrderLine_WebAuditTrail
    Public Class API
        ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Every Get call on this instance shares this collection, and items are added only after
        ''' their MasterData is set. The blocking collection allows takes and adds from concurrent
        ''' callers.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_WebAuditTrail"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the given CacheItemID, which Get sets
                ' from the clock ticks when it creates an item.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function [Get](Optional AssetID? As Integer = Nothing, Optional SalesOrderLineID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem


            ' Set metadata
            Dim resultItem As CacheItem = New CacheItem(AssetID, SalesOrderLineID) With {.ProcName = "usp_GetSalesOrderLine_WebAuditTrail",
                                                                                               .RootName = "SalesOrderLine_WebAuditTrail",
                                                                                               .RootDisplayName = "SalesOrderLine_WebAuditTrail"}
            Dim currentUsername As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try
                ' In web mode a call without a user returns at once, finalised with its last flag
                ' set, so nothing is queried or cached.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return resultItem
                End If

                If WebUID.HasValue Then
                    Dim result = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        resultItem.Finalise(currentUsername, Nothing, result.ExtendedErrorMessage)
                        Return resultItem
                    End If
                    ' This reads the first row, so a successful user lookup must return at least
                    ' one row.
                    currentUsername = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.CompositeUserName)
                End If

                Dim activeCacheItem As CacheItem


                ' Delete any expired items from cache
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is fixed at the starting count, so each item is taken once.
                    ' Only items whose ExpiryDateTime is still in the future are put back, so an
                    ' item expiring exactly now is dropped.
                    If CacheItemList.TryTake(activeCacheItem) AndAlso activeCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(activeCacheItem)
                Next

                ' Search cache in reverse time order for match.
                '  Reasoning being, latest cache item is most likely to match.
                '  Break out of loop as soon as first match found.
                For Each activeCacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A cache item will match only if;
                    ' 1. All of it's own parameters are matched (if it has any)
                    ' Or
                    ' 2. All of it's own parameters are matched but with a specific range (i.e, it's a subset of)
                    If activeCacheItem.IsMaxRows Then
                        ' A truncated item holds only part of its rows, so both its parameters
                        ' must pass ExactMatch against the request. Serving a narrower request
                        ' from cut-off data could miss rows.
                        If Not GeneralHelpers.ExactMatch(activeCacheItem.AssetID, AssetID) OrElse
                                Not GeneralHelpers.ExactMatch(activeCacheItem.SalesOrderLineID, SalesOrderLineID) Then
                            Continue For
                        End If
                        resultItem = activeCacheItem
                        Exit For
                    Else
                        ' 1. All of its non-nullable parameters are matched
                        If GeneralHelpers.ExactMatch(activeCacheItem.AssetID, AssetID) Then
                            ' 2. All of the its nullable parameters (if it has any) are equal or subset of
                            If activeCacheItem.SalesOrderLineID Is Nothing OrElse
                                    GeneralHelpers.ExactMatch(activeCacheItem.SalesOrderLineID, SalesOrderLineID) Then
                                ' So this cache item can supply our needs
                                resultItem = activeCacheItem
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' First store in the client cache
                If resultItem.MasterData Is Nothing Then


                    'Populate Metadata
                    resultItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are looked up per procedure. A MaxRows
                    ' of Nothing makes the row-limit comparison false, so nothing is trimmed.
                    resultItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_WebAuditTrail)
                    resultItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_WebAuditTrail)
                    resultItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_WebAuditTrail)


                    'Call Procedure
                    Dim connection As New Connection()
                    Dim sqlCommand As SqlCommand
                    Dim sdpAdapter As New SqlDataAdapter
                    Dim dTable As New DataTable
                    Dim CallStartDate As Long = Date.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on every read, so the set kept
                    ' in Parameters is separate from the set attached to the command below.
                    resultItem.Parameters = resultItem.SQLParameters
                    Try
                        ' Only the query path shows the hourglass, but the outer Finally hides it
                        ' on every path, including early returns.
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised as a general exception, so it reaches the second
                        ' catch and is finalised as a failure.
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
                            ' Example: with MaxRows 500 and 620 returned rows, only the first 500
                            ' are kept. IsMaxRows is set, which limits this item to exact-match
                            ' lookups later.
                            dTable = dTable.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
                        End If
                        resultItem.MasterData = dTable
                        ' The item is added before Finalise but only after a successful fill, so a
                        ' failed query never enters the cache.
                        CacheItemList.Add(resultItem)
                        resultItem.Finalise(currentUsername, CallStartDate)

                    Catch ex1 As SqlException
                        ' SQL errors go into a different Finalise argument position from other
                        ' exceptions.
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

                    ' A failed query returns here, skipping the max rows warning and the
                    ' filtering.
                    If Not resultItem.Success Then
                        Return resultItem
                    End If
                End If

                ' Display Max Rows warning to user if applicable
                If resultItem.IsMaxRows Then
                    ' This fires for cache hits as well as fresh queries whenever the item served
                    ' was truncated.
                    APSV.HandleDALIsMaxRows?.Invoke(resultItem)
                End If

                ' Return requested rows
                Return resultItem.ApplyLinq(SalesOrderLineID, WebUID)
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
