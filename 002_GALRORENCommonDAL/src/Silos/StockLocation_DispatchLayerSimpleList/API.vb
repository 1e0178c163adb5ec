' Fetches the simple list for an optional dispatch pallet stock location ID and an IsActive flag,
' both passed to the stored procedure, and caches the results per API instance. Get prunes expired
' entries and reuses a cached item whose ID matches and whose active setting can serve the
' request. Otherwise it queries the database, caps the rows at the configured limit and caches the
' item. A successful result is returned through CacheItem.ApplyLinq as a new copy filtered on
' IsActive, while a failed query returns the unfiltered item carrying its error.
Imports System.Collections.Concurrent
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DispatchLayerSimpleList
  Public Class API

#Region "Declarations"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_DispatchLayerSimpleList"

    ''' <summary>
    ''' Counts matching IDs across the whole cache and answers True only for a single match.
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
    ''' <summary>
    ''' IsActive defaults to False, which means ApplyLinq does no active-only filtering.
    ''' </summary>
    Public Function [Get](Optional DispatchPalletStockLocationID As Integer? = Nothing, Optional IsActive As Boolean = False) As CacheItem

      Dim resultItem As New CacheItem(DispatchPalletStockLocationID, IsActive) With {
        .ProcName = "usp_GetStockLocation_DispatchLayerSimpleList",
        .RootName = "StockLocation_DispatchLayerSimpleList",
        .RootDisplayName = "StockLocation_DispatchLayerSimpleList"}

      Dim errMsg As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      ' Wrapping everything lets the Finally hide the busy indicator on cache hits, failures and
      ' successes alike.
      Try

        ' Remove expired items from cache
        For i As Integer = 1 To CacheItemList.Count
          ' Items are cycled through the collection once; anything past its ExpiryDateTime is
          ' taken out and left out.
          Dim deletedItem As CacheItem = Nothing
          If CacheItemList.TryTake(deletedItem) AndAlso deletedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(deletedItem)
        Next

        ' Clone item from cache if exists
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A truncated item is reused only when both the ID and the IsActive value match exactly.
          If cachedItem.IsMaxRows Then
            ' Ensure any maxrows=true cache is an exact match
            If Not GeneralHelpers.ExactMatch(cachedItem.DispatchPalletStockLocationID, DispatchPalletStockLocationID) OrElse
               Not GeneralHelpers.ExactMatch(cachedItem.IsActive, New Boolean?(IsActive)) Then Continue For

            resultItem = cachedItem
            Exit For
          Else
            ' Exit on first exact match
            If GeneralHelpers.ExactMatch(cachedItem.DispatchPalletStockLocationID, DispatchPalletStockLocationID) Then
              ' A non-truncated item fetched with IsActive False can also serve an IsActive True
              ' request, because ApplyLinq then filters its rows. Cached (5, False) answers Get(5,
              ' True), but cached (5, True) never answers Get(5, False).
              If Not cachedItem.IsActive OrElse cachedItem.IsActive = IsActive Then
                resultItem = cachedItem
                Exit For
              End If
            End If
          End If
        Next

        ' When no cached item was chosen, MasterData is still empty and a database query is
        ' forced.
        If resultItem.MasterData Is Nothing Then

          ' Setup query
          resultItem.CacheItemID = Date.Now.Ticks
          ' Settings are looked up each time a query runs, keyed by this procedure's enum value.
          resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchLayerSimpleList) : 'So that we are not constantly making this call
          resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchLayerSimpleList)
          resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchLayerSimpleList)

          Dim cn As New Connection
          Dim command As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startMs As Long = Date.Now.Ticks

          ' Parameters keeps its own parameter objects; the command below gets a freshly built set
          ' from the same property.
          resultItem.Parameters = resultItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()
            ' Open failures become exceptions, so ConnectionError ends up on the item via the
            ' general Catch.
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
            command = New SqlCommand With {
              .Connection = cn.Conn,
              .CommandType = System.Data.CommandType.StoredProcedure,
              .CommandTimeout = resultItem.QueryTimeout,
              .CommandText = resultItem.ProcName}
            command.Parameters.AddRange(resultItem.SQLParameters.ToArray)
            da.SelectCommand = command
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' het MaxRows flag
            If dt.Rows.Count > resultItem.MaxRows Then
              ' Example: MaxRows 200 with 201 rows sets the flag and cuts the table to 200;
              ' exactly 200 rows leaves the flag unset.
              resultItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
            End If
            resultItem.MasterData = dt
            ' The table cached here is the procedure's output before ApplyLinq, so later requests
            ' are filtered from it by IsActive.
            CacheItemList.Add(resultItem)
            resultItem.Finalise(errMsg, startMs, Nothing, Nothing, Nothing, False)
          Catch sqlex As SqlException
            resultItem.Finalise(errMsg, startMs, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            resultItem.Finalise(errMsg, startMs, Nothing, ex, Nothing, False)
          Finally
            ' Cleanup happens before the Success check, so nothing stays open on the early return.
            If cn IsNot Nothing Then cn.CloseConn()
            cn.Dispose()
            da.Dispose()
          End Try

          ' Handle query fail
          If Not resultItem.Success Then Return resultItem

        End If

        ' Fires for both cached and freshly truncated items, before filtering.
        If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)

        ' ApplyLinq returns a new item with its own table, so callers never hold the cached
        ' instance on this path.
        Return resultItem.ApplyLinq(IsActive)

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

  End Class
End Namespace
