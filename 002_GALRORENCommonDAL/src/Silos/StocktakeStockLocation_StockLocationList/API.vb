' Fetches a stocktake's stock-location list through
' usp_GetStocktakeStockLocation_StockLocationList and keeps results in an in-memory cache keyed by
' StocktakeID. Get drops expired items, looks for a cached item with the same StocktakeID, and
' queries the database only when none is found. A fresh result has its rows capped at the
' configured maximum before it is added to the list. Callers receive the CacheItem itself, whose
' Success, MasterData and IsMaxRows describe the outcome.
Imports System.Collections.Concurrent
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_StockLocationList
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Properties"

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "StocktakeStockLocation_StockLocationList"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Get "

        ''' <summary>
        ''' Nothing is a key of its own; a cached item is reused only when GeneralHelpers.ExactMatch
        ''' accepts its StocktakeID against this argument.
        ''' </summary>
        Public Function [Get](Optional StocktakeID As Integer? = Nothing) As CacheItem

            Dim p As New CacheItem(StocktakeID)

            p.ProcName = "usp_GetStocktakeStockLocation_StockLocationList"
            p.RootName = "StocktakeStockLocation_StockLocationList"
            p.RootDisplayName = "StocktakeStockLocation_StockLocationList"
            Dim ExceptionGUID As String = Nothing

            APSV.LastActivityDateTime = Date.Now  'set to stop timers kicking in

            Try

                'expire all cache items that are no longer valid
                For i As Integer = 1 To CacheItemList.Count
                    ' Each of the Count passes takes one item from the front and re-adds it at the
                    ' back only if it has not yet expired. After a full pass every expired item is
                    ' gone; Count is read once, when the loop starts.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'hunt for cache item that is still valid
                For Each item As CacheItem In From item1 In CacheItemList
                                              Order By item1.ExpiryDateTime Descending
                    ' Both branches apply the same StocktakeID test, so a truncated item is reused
                    ' like a complete one, and ordering by ExpiryDateTime descending makes the
                    ' newest match win.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                            p = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                            p = item
                            Exit For
                        End If
                    End If
                Next

                If p.MasterData Is Nothing Then

                    ' The creation tick count becomes the item's id, which the CacheExists indexer
                    ' looks up.
                    p.CacheItemID = Date.Now.Ticks
                    p.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StockLocationList)
                    p.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StockLocationList)
                    p.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StockLocationList)

                    Dim Conn As New Connection
                    Dim SQLComm As SqlCommand
                    Dim SQLDA As New SqlDataAdapter
                    Dim SQLDT As New DataTable
                    Dim TickStart As Long = Date.Now.Ticks

                    p.Parameters = p.SQLParameters

                    Try

                        ' The hourglass is shown only when the database is queried, but the outer
                        ' Finally hides it on every call.
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        SQLComm = New SqlCommand With {.Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = p.QueryTimeout,
                            .CommandText = p.ProcName}

                        SQLComm.Parameters.AddRange(p.SQLParameters.ToArray)
                        SQLDA.SelectCommand = SQLComm
                        SQLDT.BeginLoadData()
                        SQLDA.Fill(SQLDT)
                        SQLDT.EndLoadData()

                        ' Example: with MaxRows 500 and 650 rows returned, the first 500 rows are
                        ' copied to a new table and IsMaxRows is set, so later cache hits still
                        ' report truncation.
                        If SQLDT.Rows.Count > p.MaxRows Then

                            p.IsMaxRows = True
                            SQLDT = SQLDT.AsEnumerable.Take(p.MaxRows).CopyToDataTable

                        End If

                        p.MasterData = SQLDT
                        ' The item is cached only after a successful fill; a failure before this
                        ' line leaves the cache unchanged.
                        CacheItemList.Add(p)

                        p.Finalise(ExceptionGUID, TickStart, Nothing, Nothing, Nothing, False)

                    Catch Ex As SqlException
                        p.Finalise(ExceptionGUID, TickStart, Nothing, Nothing, Ex, False)
                    Catch Ex As Exception
                        p.Finalise(ExceptionGUID, TickStart, Nothing, Ex, Nothing, False)
                    Finally
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        SQLDA.Dispose()
                    End Try

                    ' A failed fetch returns here and skips the max-rows handler.
                    If Not p.Success Then Return p

                End If

                ' Runs for fresh and cached results alike, so a truncated cached item triggers the
                ' handler on every hit.
                If p.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(p)

                Return p

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
