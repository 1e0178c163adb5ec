' Returns a filtered list of dispatch orders from a stored procedure, keeping earlier results in
' an in-memory list that each API instance holds. Get first drops expired entries. It then reuses
' a cached entry whose filters are the same as or broader than the request, and only queries the
' database when none fits. A fresh result is cut to MaxRows, added to the cache and finalised. On
' success the chosen result is narrowed by ApplyLinq with the caller's filters. CacheExists lets
' callers check whether an entry with a given id is still cached.
Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_List

    Public Class API

        ' ReSharper disable once UnusedMember.Global
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DispatchOrder_List"

        ''' <summary>
        ''' Credentials are used only on a cache miss, to open the connection for the stored
        ''' procedure.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Builds a request from the filters, then either swaps it for a matching cached item or
        ''' fills it from the database. It returns the request unfiltered if the load fails,
        ''' otherwise the result of ApplyLinq.
        ''' </summary>
        Public Function [Get](
            Optional ByVal ClientPORef As String = Nothing,
            Optional ByVal DispatchOrderNo As Integer? = Nothing,
            Optional ByVal DispatchToClientID As Integer? = Nothing,
            Optional ByVal DispatchOrderTypeID As Integer? = Nothing,
            Optional ByVal OrderDateFrom As Date? = Nothing,
            Optional ByVal OrderDateTo As Date? = Nothing,
            Optional ByVal ConsignmentClientID As Integer? = Nothing,
            Optional ByVal FilterDispatchOrderStatusID As Integer? = Nothing,
            Optional ByVal IsSpecifiedSerialNo As Boolean = False,
            Optional ByVal IsNotSpecifiedSerialNo As Boolean = False,
            Optional ByVal DispatchOrderPriorityID As Integer? = Nothing,
            Optional ByVal IsRepatriation As Boolean = False,
            Optional ByVal OwnerClientID As Integer? = Nothing,
            Optional ByVal HasNonZeroTransportCostDispatchLoadOrder As Boolean = False
        ) As CacheItem


            ' ReSharper disable once UseObjectOrCollectionInitializer
            Dim dataRequest As New CacheItem(
                                                ClientPORef,
                                                DispatchOrderNo,
                                                DispatchToClientID,
                                                DispatchOrderTypeID,
                                                OrderDateFrom,
                                                OrderDateTo,
                                                ConsignmentClientID,
                                                FilterDispatchOrderStatusID,
                                                IsSpecifiedSerialNo,
                                                IsNotSpecifiedSerialNo,
                                                DispatchOrderPriorityID,
                                                IsRepatriation,
                                                OwnerClientID,
                                                HasNonZeroTransportCostDispatchLoadOrder
                                             )

            ' Runs as the CommandText of a StoredProcedure command when no cached entry serves the
            ' request.
            dataRequest.ProcName = "usp_GetDispatchOrder_List"

            dataRequest.RootName = "DispatchOrder_List"
            dataRequest.RootDisplayName = "DispatchOrder_List"
            ' Stays Nothing throughout and is passed to Finalise on every outcome.
            Dim hashKey As String = Nothing

            ' Stamped on every call, including those answered from the cache.
            APSV.LastActivityDateTime = Date.Now
            Try

                ' --------------------
                ' Remove expired cache
                ' --------------------
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop count is fixed at the start, so each entry present then is taken
                    ' once and re-added only if its expiry is still in the future. For example,
                    ' three entries with one expired leave two.
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' --------------------
                ' Can I take the data from the cache ?
                ' --------------------
                Dim foundItem As CacheItem
                ' The latest expiry is checked first, so the most recently cached matching entry
                ' wins.
                For Each foundItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry lacks rows beyond MaxRows, so narrowing it client-side
                    ' could silently drop results. It is reused only when every filter matches
                    ' exactly.
                    If foundItem.IsMaxRows Then
                        If Not ExactMatch(foundItem.ClientPORef, ClientPORef) _
                             OrElse Not ExactMatch(foundItem.DispatchOrderNo, DispatchOrderNo) _
                             OrElse Not ExactMatch(foundItem.DispatchToClientID, DispatchToClientID) _
                             OrElse Not ExactMatch(foundItem.DispatchOrderTypeID, DispatchOrderTypeID) _
                             OrElse Not ExactMatch(foundItem.OrderDateFrom, OrderDateFrom) _
                             OrElse Not ExactMatch(foundItem.OrderDateTo, OrderDateTo) _
                             OrElse Not ExactMatch(foundItem.ConsignmentClientID, ConsignmentClientID) _
                             OrElse Not ExactMatch(foundItem.FilterDispatchOrderStatusID, FilterDispatchOrderStatusID) _
                             OrElse Not ExactMatch(foundItem.IsSpecifiedSerialNo, IsSpecifiedSerialNo) _
                             OrElse Not ExactMatch(foundItem.IsNotSpecifiedSerialNo, IsNotSpecifiedSerialNo) _
                             OrElse Not ExactMatch(foundItem.DispatchOrderPriorityID, DispatchOrderPriorityID) _
                             OrElse Not ExactMatch(foundItem.IsRepatriation, IsRepatriation) _
                             OrElse Not ExactMatch(foundItem.OwnerClientID, OwnerClientID) _
                             OrElse Not ExactMatch(foundItem.HasNonZeroTransportCostDispatchLoadOrder, HasNonZeroTransportCostDispatchLoadOrder) _
                             Then

                            Continue For

                        Else

                            dataRequest = foundItem

                            Exit For

                        End If
                    Else
                        ' A complete entry can serve a narrower request, because ApplyLinq filters
                        ' it afterwards. A Nothing or False cached filter covers any requested
                        ' value. For example, cached DispatchOrderNo Nothing matches a request for
                        ' 42, but cached 42 does not match a request for Nothing.
                        If foundItem.ClientPORef Is Nothing OrElse ExactMatch(foundItem.ClientPORef, ClientPORef) Then
                            If Not foundItem.DispatchOrderNo.HasValue OrElse ExactMatch(foundItem.DispatchOrderNo, DispatchOrderNo) Then
                                If Not foundItem.DispatchToClientID.HasValue OrElse ExactMatch(foundItem.DispatchToClientID, DispatchToClientID) Then
                                    If Not foundItem.DispatchOrderTypeID.HasValue OrElse ExactMatch(foundItem.DispatchOrderTypeID, DispatchOrderTypeID) Then
                                        ' Dates and FilterDispatchOrderStatusID are never passed
                                        ' to ApplyLinq, so they must match exactly for any reuse.
                                        If ExactMatch(foundItem.OrderDateFrom, OrderDateFrom) AndAlso ExactMatch(foundItem.OrderDateTo, OrderDateTo) Then
                                            If Not foundItem.ConsignmentClientID.HasValue OrElse ExactMatch(foundItem.ConsignmentClientID, ConsignmentClientID) Then
                                                ' A cached False on either serial-number flag covers
                                                ' both requested values, while a cached True needs a
                                                ' requested True.
                                                If ExactMatch(foundItem.FilterDispatchOrderStatusID, FilterDispatchOrderStatusID) _
                                                    AndAlso (Not foundItem.IsSpecifiedSerialNo OrElse foundItem.IsSpecifiedSerialNo = IsSpecifiedSerialNo) _
                                                    AndAlso (Not foundItem.IsNotSpecifiedSerialNo OrElse foundItem.IsNotSpecifiedSerialNo = IsNotSpecifiedSerialNo) _
                                                    Then
                                                    If Not foundItem.DispatchOrderPriorityID.HasValue OrElse ExactMatch(foundItem.DispatchOrderPriorityID, DispatchOrderPriorityID) Then
                                                        If Not foundItem.IsRepatriation OrElse foundItem.IsRepatriation = IsRepatriation Then
                                                            If Not foundItem.OwnerClientID.HasValue OrElse ExactMatch(foundItem.OwnerClientID, OwnerClientID) Then
                                                                If Not foundItem.HasNonZeroTransportCostDispatchLoadOrder OrElse foundItem.HasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder Then

                                                                    ' Replacing the request with the cached item leaves
                                                                    ' MasterData set, which skips the database block
                                                                    ' below.
                                                                    dataRequest = foundItem

                                                                    Exit For

                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' --------------------
                ' No, Then get data from DB
                ' --------------------
                If dataRequest.MasterData Is Nothing Then

                    ' The tick count at load time becomes the id that CacheExists looks up.
                    dataRequest.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are read per stored procedure from the
                    ' data layer before the query runs.
                    dataRequest.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_List)
                    dataRequest.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_List)
                    dataRequest.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_List)
                    Dim conn As New Connection()
                    Dim cmd As SqlCommand
                    Dim adaptor As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' The start time is handed to Finalise on success and on both failure paths.
                    Dim started As Long = Date.Now.Ticks
                    'Set the parameters
                    dataRequest.Parameters = dataRequest.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so the general handler below
                        ' records it through Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = dataRequest.QueryTimeout,
                            .CommandText = dataRequest.ProcName
                        }
                        ' Parameters come from the request's own filter values, so the cache entry
                        ' records exactly what was queried.
                        cmd.Parameters.AddRange(dataRequest.SQLParameters.ToArray())
                        adaptor.SelectCommand = cmd
                        dt.BeginLoadData()
                        adaptor.Fill(dt)
                        dt.EndLoadData()
                        ' With MaxRows 500, a fill of 620 rows sets IsMaxRows and keeps the first
                        ' 500. Exactly 500 rows is not flagged.
                        If dt.Rows.Count > dataRequest.MaxRows Then
                            dataRequest.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(CInt(dataRequest.MaxRows)).CopyToDataTable
                        End If
                        dataRequest.MasterData = dt

                        'New data so add to cache
                        CacheItemList.Add(dataRequest)

                        ' Finalise runs after the entry is already in the cache, so the cached
                        ' item and the returned item are the same object.
                        dataRequest.Finalise(hashKey, started, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SqlException goes to a different Finalise argument than other
                        ' exceptions. Neither failure adds the entry to the cache.
                        dataRequest.Finalise(hashKey, started, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        dataRequest.Finalise(hashKey, started, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs after both success and failure, so the connection and adapter are
                        ' released before any early return.
                        conn?.CloseConn()
                        conn.Dispose()
                        adaptor.Dispose()
                    End Try

                    ' A failed load is returned as is, without ApplyLinq. The outer Finally still
                    ' hides the hourglass.
                    If Not dataRequest.Success Then
                        Return dataRequest
                    End If

                End If

                ' --------------------
                ' Finally, apply User selection at Client level (ie. the client layer)
                ' --------------------
                If dataRequest.IsMaxRows Then
                    ' Fires for truncated results from a fresh load or a reused cached entry
                    ' alike.
                    APSV.HandleDALIsMaxRows?.Invoke(dataRequest)
                End If

                ' Only the filters that allowed broader cached reuse are applied here. The dates
                ' and status filter were matched exactly during the cache lookup.
                Return dataRequest.ApplyLinq _
                     (
                         ClientPORef,
                         DispatchOrderNo,
                         DispatchToClientID,
                         DispatchOrderTypeID,
                         ConsignmentClientID,
                         IsSpecifiedSerialNo,
                         IsNotSpecifiedSerialNo,
                         DispatchOrderPriorityID,
                         IsRepatriation,
                         OwnerClientID,
                         HasNonZeroTransportCostDispatchLoadOrder
                     )

            Finally

                ' Invoked on every exit, including cache hits where the show callback never ran
                ' and failed loads that returned early.
                APSV.HideDALHourGlass?.Invoke()

            End Try
        End Function

        ''' <summary>
        ''' True only when exactly one cached entry has the id. Both zero and duplicate ids give
        ''' False. Entries already purged by Get count as absent.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class

    Public Class CacheExpiry
    End Class

End Namespace
