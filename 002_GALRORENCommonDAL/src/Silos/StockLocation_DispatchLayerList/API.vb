' Runs a stored procedure for an optional dispatch pallet stock location ID and keeps the results
' in an in-memory cache held by the API instance, so repeated calls with the same ID reuse earlier
' rows until they expire. Get first drops expired entries, then looks for an exact ID match. Only
' on a miss does it open a connection with the stored credentials, fill a table, cut it to the
' configured row limit and add the item to the cache. Query errors are caught and recorded on the
' returned item rather than thrown, and APSV callbacks show and hide a busy indicator around the
' work.
Imports System.Collections.Concurrent
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DispatchLayerList
  Public Class API

#Region "Declarations"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds every successfully filled item for this instance; each Get prunes it and then searches
    ''' it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_DispatchLayerList"

    ''' <summary>
    ''' True only when exactly one cached item carries the ID; zero matches and duplicate matches
    ''' both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get"
    Public Function [Get](Optional DispatchPalletStockLocationID As Integer? = Nothing) As CacheItem

      Dim resultItem As New CacheItem(DispatchPalletStockLocationID) With {
        .ProcName = "usp_GetStockLocation_DispatchLayerList",
        .RootName = "StockLocation_DispatchLayerList",
        .RootDisplayName = "StockLocation_DispatchLayerList"}

      Dim errMsg As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      ' The outer Finally hides the busy indicator on every exit, including cache hits where it
      ' was never shown.
      Try

        ' Remove expired items from cache
        For i As Integer = 1 To CacheItemList.Count
          ' The loop runs as many times as there were items at the start. With the default queue
          ' ordering, each TryTake removes the oldest entry and a kept one goes to the back, so
          ' every item is checked once. An item whose ExpiryDateTime is now or earlier is not
          ' re-added: of three items with one expired, two remain.
          Dim deletedItem As CacheItem = Nothing
          If CacheItemList.TryTake(deletedItem) AndAlso deletedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(deletedItem)
        Next

        ' Clone item from cache if exists
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' Items are visited latest-expiry first, so the freshest match wins. Both branches
          ' accept only an exact ID match as decided by GeneralHelpers.ExactMatch, and the cached
          ' instance itself is returned, not a copy.
          If cachedItem.IsMaxRows Then
            ' Ensure any maxrows=true cache is an exact match
            If Not GeneralHelpers.ExactMatch(cachedItem.DispatchPalletStockLocationID, DispatchPalletStockLocationID) Then Continue For

            resultItem = cachedItem
            Exit For
          Else
            ' Exit on first exact match
            If GeneralHelpers.ExactMatch(cachedItem.DispatchPalletStockLocationID, DispatchPalletStockLocationID) Then
              resultItem = cachedItem
              Exit For
            End If
          End If
        Next

        ' A new item has no MasterData, so this is true exactly when no cached item was chosen.
        If resultItem.MasterData Is Nothing Then

          ' Setup query
          resultItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row limit come from DataLayer settings keyed by this
          ' procedure and are stored on the item.
          resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchLayerList) : 'So that we are not constantly making this call
          resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchLayerList)
          resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchLayerList)

          Dim cn As New Connection
          Dim command As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          ' Holds Date.Now.Ticks, not milliseconds; Finalise receives it as the start time.
          Dim startMs As Long = Date.Now.Ticks

          ' Each read of SQLParameters builds new SqlParameter objects, and a SqlParameter can
          ' belong to only one command, so Parameters keeps one set while the command gets
          ' another.
          resultItem.Parameters = resultItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()
            ' A failed open is turned into an exception so the general Catch records
            ' cn.ConnectionError on the item.
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
            command = New SqlCommand With {
              .Connection = cn.Conn,
              .CommandType = System.Data.CommandType.StoredProcedure,
              .CommandTimeout = resultItem.QueryTimeout,
              .CommandText = resultItem.ProcName}
            command.Parameters.AddRange(resultItem.SQLParameters.ToArray)
            da.SelectCommand = command
            ' Suspends notifications, index maintenance and constraints while Fill loads the rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' het MaxRows flag
            If dt.Rows.Count > resultItem.MaxRows Then
              ' Example: MaxRows 500 with 750 rows returned sets IsMaxRows and keeps the first 500
              ' rows.
              resultItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
            End If
            resultItem.MasterData = dt
            ' Only a successful fill reaches the cache; an exception skips this Add, so failed
            ' results are never reused.
            CacheItemList.Add(resultItem)
            resultItem.Finalise(errMsg, startMs, Nothing, Nothing, Nothing, False)
          Catch sqlex As SqlException
            ' SqlException and other exceptions go to different Finalise argument positions.
            resultItem.Finalise(errMsg, startMs, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            resultItem.Finalise(errMsg, startMs, Nothing, ex, Nothing, False)
          Finally
            ' Runs whether or not the fill succeeded, releasing the connection and adapter before
            ' Success is checked.
            If cn IsNot Nothing Then cn.CloseConn()
            cn.Dispose()
            da.Dispose()
          End Try

          ' Handle query fail
          If Not resultItem.Success Then Return resultItem

        End If

        ' Also fires when a truncated item is served from the cache, so the handler sees every
        ' capped result.
        If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)

        Return resultItem

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

  End Class
End Namespace
