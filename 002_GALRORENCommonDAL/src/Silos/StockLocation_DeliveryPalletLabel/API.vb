' Serves stock-location rows for delivery pallet labels from an in-memory cache, and calls
' usp_GetStockLocation_DeliveryPalletLabel only when no cached item fits. Get first drops expired
' CacheItems from the BlockingCollection, then scans the rest, latest expiry first, for one whose
' StockLocationID passes ExactMatch. On a miss it reads the timeout, expiry and row limit from
' APSV.DataLayer, fills a DataTable, trims it to the row limit and adds the new item to the
' collection. CacheItemList is an instance property, so each API instance keeps its own cache.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_DeliveryPalletLabel

    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Holds every cached result for this instance; Get purges, searches and appends to it, and
        ''' CacheExists counts in it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_DeliveryPalletLabel"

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

        Public Function [Get](Optional StockLocationID As Integer? = Nothing) As CacheItem
            Dim MatchItem = New CacheItem(StockLocationID)

            'Populate cache framework members of main constructor
            MatchItem.ProcName = "usp_GetStockLocation_DeliveryPalletLabel"
            MatchItem.RootName = "StockLocation_DeliveryPalletLabel"
            MatchItem.RootDisplayName = "StockLocation_DeliveryPalletLabel"

            Dim ExceptionError As String = Nothing

            ' Recorded on every call, whether the cache answers it or not.
            APSV.LastActivityDateTime = DateTime.Now

            Try 'App APSV.ShowDALHourGlass handler
                'Delete expired entries
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, and the collection's default queue order
                    ' re-adds each kept item at the back, so every item present at the start is
                    ' examined once. Expired items are simply not put back: three items with one
                    ' expired leaves two.
                    Dim take As CacheItem = Nothing
                    If CacheItemList.TryTake(take) AndAlso take.ExpiryDateTime > Date.Now Then CacheItemList.Add(take)
                Next

                'Search for cached results, using an ordered enumerator 
                Dim StockLocation_DeliveryPalletLabelListItem As CacheItem
                ' The scan tests the longest-lived item first, and the first match wins. Both
                ' branches apply the same StockLocationID test, so a truncated item is reused on
                ' an exact match just like a complete one.
                For Each StockLocation_DeliveryPalletLabelListItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    'Test max rows items first
                    If StockLocation_DeliveryPalletLabelListItem.IsMaxRows Then
                        'Cached items marked as MaxRows can only be used if params entirely match
                        If Not ExactMatch(StockLocation_DeliveryPalletLabelListItem.StockLocationID, StockLocationID) Then
                            Continue For
                        End If

                        MatchItem = StockLocation_DeliveryPalletLabelListItem 'Cache item exact match
                        Exit For
                    Else
                        'ALWAYS return the most recently cached, unexpired result, if all parameters match exactly
                        If ExactMatch(StockLocation_DeliveryPalletLabelListItem.StockLocationID, StockLocationID) Then
                            MatchItem = StockLocation_DeliveryPalletLabelListItem 'Cache item exact match
                            Exit For
                        End If
                    End If
                Next

                ' A MatchItem still lacking MasterData means no cached item matched, so the
                ' database is queried.
                If MatchItem.MasterData Is Nothing Then

                    MatchItem.CacheItemID = Date.Now.Ticks
                    MatchItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletLabel)
                    MatchItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletLabel)
                    MatchItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DeliveryPalletLabel)

                    Dim DRGV2Connection As New Connection
                    Dim StockLocation_DeliveryPalletLabelAdapter As New SqlDataAdapter
                    Dim StockLocation_DeliveryPalletLabelTable As New DataTable
                    Dim ConnectionTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on each read, so Parameters and the command
                    ' hold separate SqlParameter objects; one SqlParameter cannot belong to two
                    ' command collections.
                    MatchItem.Parameters = MatchItem.SQLParameters

                    'Load the new item
                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not DRGV2Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DRGV2Connection.ConnectionError)

                        Dim StockLocation_DeliveryPalletLabelCommand = New SqlCommand With {.Connection = DRGV2Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = MatchItem.QueryTimeout, .CommandText = MatchItem.ProcName}
                        StockLocation_DeliveryPalletLabelCommand.Parameters.AddRange(MatchItem.SQLParameters.ToArray)

                        StockLocation_DeliveryPalletLabelAdapter.SelectCommand = StockLocation_DeliveryPalletLabelCommand
                        StockLocation_DeliveryPalletLabelTable.BeginLoadData()
                        StockLocation_DeliveryPalletLabelAdapter.Fill(StockLocation_DeliveryPalletLabelTable)
                        StockLocation_DeliveryPalletLabelTable.EndLoadData()

                        Dim rowCount As Integer = StockLocation_DeliveryPalletLabelTable.Rows.Count
                        ' When MaxRows is Nothing, the comparison yields Nothing and the branch is
                        ' skipped. For example, MaxRows 500 with 730 rows fetched sets IsMaxRows
                        ' and keeps the first 500 rows.
                        If rowCount > MatchItem.MaxRows Then
                            MatchItem.IsMaxRows = True
                            StockLocation_DeliveryPalletLabelTable = StockLocation_DeliveryPalletLabelTable.AsEnumerable().Take(MatchItem.MaxRows.Value).CopyToDataTable
                        End If
                        MatchItem.MasterData = StockLocation_DeliveryPalletLabelTable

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
                        StockLocation_DeliveryPalletLabelAdapter.Dispose()
                    End Try

                    ' A failed load returns here, which skips the max-rows handler.
                    If Not MatchItem.Success Then Return MatchItem
                End If

                If MatchItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(MatchItem)

                Return MatchItem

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
