' Serves delivery-pallet stock-location lists from an in-memory cache, and calls
' usp_GetStockLocation_DeliveryPalletList only when no cached item can cover the request. Get
' purges expired CacheItems and then scans the rest, latest expiry first. A complete cached item
' whose IDs are Nothing or match the request can serve it, while a truncated item must match all
' four IDs. On a miss it fills, trims and caches a new item. Every successful result is passed
' through ApplyLinq with the requested IDs before it is returned.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_DeliveryPalletList

    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Holds every cached result for this API instance; Get purges, searches and appends to it,
        ''' and CacheExists counts in it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_DeliveryPalletList"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns True only when exactly one cached item carries this ID, so no match and
        ''' duplicate IDs both give False. IDs are Date.Now.Ticks values set when an item is loaded.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional SalesOrderID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ParentStockLocationID As Integer? = Nothing, Optional StockLocationStatusID As Integer? = Nothing) As CacheItem
            Dim MatchItem = New CacheItem(SalesOrderID, LocationID, ParentStockLocationID, StockLocationStatusID) 'Only filter here with ID parameters - not flags filters which are performed by each control with its own subset

            'Populate cache framework members of main constructor
            MatchItem.ProcName = "usp_GetStockLocation_DeliveryPalletList"
            MatchItem.RootName = "StockLocation_DeliveryPalletList"
            MatchItem.RootDisplayName = "StockLocation_DeliveryPalletList"

            Dim ExceptionError As String = Nothing

            ' Recorded on every call, whether the cache answers it or not.
            APSV.LastActivityDateTime = DateTime.Now

            Try 'App APSV.ShowDALHourGlass handler
                'Delete expired entries
                For i As Integer = 1 To CacheItemList.Count
                    Dim take As CacheItem = Nothing
                    ' The loop bound is read once, and queue order re-adds each kept item at the
                    ' back, so each item present at the start is examined once. An expired item is
                    ' simply not put back.
                    If CacheItemList.TryTake(take) AndAlso take.ExpiryDateTime > Date.Now Then CacheItemList.Add(take)
                Next

                'Search for cached results, using an ordered enumerator 
                Dim StockLocation_DeliveryPalletListListItem As CacheItem
                ' The first item that matches ends the scan, so among candidates the one with the
                ' latest ExpiryDateTime is used.
                For Each StockLocation_DeliveryPalletListListItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    'Test max rows items first
                    If StockLocation_DeliveryPalletListListItem.IsMaxRows Then
                        'Cached items marked as MaxRows can only be used if params entirely match
                        If Not ExactMatch(StockLocation_DeliveryPalletListListItem.SalesOrderID, SalesOrderID) OrElse Not ExactMatch(StockLocation_DeliveryPalletListListItem.LocationID, LocationID) OrElse Not ExactMatch(StockLocation_DeliveryPalletListListItem.ParentStockLocationID, ParentStockLocationID) OrElse Not ExactMatch(StockLocation_DeliveryPalletListListItem.StockLocationStatusID, StockLocationStatusID) Then
                            Continue For
                        End If

                        ' A truncated table may lack rows that any other request needs, so a
                        ' truncated item is reused only after all four IDs pass ExactMatch.
                        MatchItem = StockLocation_DeliveryPalletListListItem 'Cache item exact match
                        Exit For
                    Else
                        'ALWAYS return the most recently cached, unexpired result, if all parameters match exactly or any non-supplied ID parameter matches all cached items
                        If (StockLocation_DeliveryPalletListListItem.SalesOrderID Is Nothing _
                            OrElse ExactMatch(StockLocation_DeliveryPalletListListItem.SalesOrderID, SalesOrderID)) _
                           AndAlso (StockLocation_DeliveryPalletListListItem.LocationID Is Nothing _
                            OrElse ExactMatch(StockLocation_DeliveryPalletListListItem.LocationID, LocationID)) _
                           AndAlso (StockLocation_DeliveryPalletListListItem.ParentStockLocationID Is Nothing _
                            OrElse ExactMatch(StockLocation_DeliveryPalletListListItem.ParentStockLocationID, ParentStockLocationID)) _
                           AndAlso (StockLocation_DeliveryPalletListListItem.StockLocationStatusID Is Nothing _
                            OrElse ExactMatch(StockLocation_DeliveryPalletListListItem.StockLocationStatusID, StockLocationStatusID)) Then

                            ' A cached ID of Nothing came from a query not filtered on that
                            ' column, so it matches any requested value, and ApplyLinq narrows the
                            ' result afterwards. For example, a cached item with SalesOrderID
                            ' Nothing and LocationID 5 serves a request for SalesOrderID 12 and
                            ' LocationID 5.
                            MatchItem = StockLocation_DeliveryPalletListListItem 'Cache item exact match
                            Exit For
                        End If
                    End If
                Next

                ' A MatchItem still lacking MasterData means no cached item matched, so the
                ' database is queried with all four IDs.
                If MatchItem.MasterData Is Nothing Then

                    MatchItem.CacheItemID = Date.Now.Ticks
                    MatchItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletList)
                    MatchItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletList)
                    MatchItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletList)

                    Dim DRGV2Connection As New Connection
                    Dim StockLocation_DeliveryPalletListAdapter As New SqlDataAdapter
                    Dim StockLocation_DeliveryPalletListTable As New DataTable
                    Dim ConnectionTicks As Long = DateTime.Now.Ticks

                    MatchItem.Parameters = MatchItem.SQLParameters

                    'Load the new item
                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not DRGV2Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DRGV2Connection.ConnectionError)

                        Dim StockLocation_DeliveryPalletListCommand = New SqlCommand With {.Connection = DRGV2Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = MatchItem.QueryTimeout, .CommandText = MatchItem.ProcName}
                        StockLocation_DeliveryPalletListCommand.Parameters.AddRange(MatchItem.SQLParameters.ToArray)

                        StockLocation_DeliveryPalletListAdapter.SelectCommand = StockLocation_DeliveryPalletListCommand
                        StockLocation_DeliveryPalletListTable.BeginLoadData()
                        StockLocation_DeliveryPalletListAdapter.Fill(StockLocation_DeliveryPalletListTable)
                        StockLocation_DeliveryPalletListTable.EndLoadData()

                        Dim rowCount As Integer = StockLocation_DeliveryPalletListTable.Rows.Count
                        ' When MaxRows is Nothing, the comparison yields Nothing and the branch is
                        ' skipped. For example, MaxRows 1000 with 1200 rows fetched sets IsMaxRows
                        ' and keeps the first 1000 rows.
                        If rowCount > MatchItem.MaxRows Then
                            MatchItem.IsMaxRows = True
                            StockLocation_DeliveryPalletListTable = StockLocation_DeliveryPalletListTable.AsEnumerable().Take(MatchItem.MaxRows.Value).CopyToDataTable
                        End If
                        MatchItem.MasterData = StockLocation_DeliveryPalletListTable

                        ' Reached only when the fill succeeds, so a failed load is never cached
                        ' and the next call runs the query again.
                        CacheItemList.Add(MatchItem)
                        MatchItem.Finalise(ExceptionError, ConnectionTicks, Nothing, Nothing, Nothing, False)
                    Catch ex_sql As SqlException
                        MatchItem.Finalise(ExceptionError, ConnectionTicks, Nothing, Nothing, ex_sql, False)
                    Catch ex As Exception
                        MatchItem.Finalise(ExceptionError, ConnectionTicks, Nothing, ex, Nothing, False)
                    Finally
                        If DRGV2Connection IsNot Nothing Then DRGV2Connection.CloseConn()
                        DRGV2Connection.Dispose()
                        StockLocation_DeliveryPalletListAdapter.Dispose()
                    End Try

                    ' A failed load returns the unfiltered MatchItem here, which skips both the
                    ' max-rows handler and ApplyLinq.
                    If Not MatchItem.Success Then Return MatchItem
                End If

                ' The handler receives the cached item itself, before ApplyLinq filters anything.
                If MatchItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(MatchItem)

                ' Runs on every successful return, hit or miss, with the request's own four IDs,
                ' so a broader cached item is narrowed to this request.
                Return MatchItem.ApplyLinq(SalesOrderID, LocationID, ParentStockLocationID, StockLocationStatusID) 'Stored in cache; return a filtered copy

            Finally
                ' Hides the hourglass on every exit, including cache hits where it was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

    Public Class CacheExpiry
    End Class

End Namespace
