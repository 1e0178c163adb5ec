' Fetches stock location summaries through the usp_GetStockLocation_Summary stored procedure and
' caches them in memory per API instance. Get first drops expired entries, then looks for a cached
' item whose filters can serve the request. Only when none fits does it open a connection, run the
' procedure, cap the rows at the configured limit and store the new item. A successful result is
' the copy made by CacheItem.ApplyLinq, narrowed by the caller's HasNoAsset flag, and the
' hourglass callbacks bracket the whole call.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_Summary

  Public Class API

    Private ReadOnly _appDbCredentials As Global.GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' The default BlockingCollection is queue-ordered: TryTake removes from the front and Add
    ''' appends at the back, which the expiry sweep in Get relies on.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or duplicate IDs both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "StockLocation_Summary"
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional LocationID As Integer? = Nothing, Optional HasAsset As Boolean = False, Optional HasNoAsset As Boolean = False) As CacheItem

      Dim newCacheItem = New CacheItem(LocationID, HasAsset, HasNoAsset) With {
        .ProcName = "usp_GetStockLocation_Summary",
        .RootName = "StockLocation_Summary",
        .RootDisplayName = "StockLocation_Summary"
      }

      Dim ErrorStr As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now
      Try

        ' Count is read once, so each pass rotates one item from front to back and drops it if
        ' expired. Three items with the middle one expired leave two.
        For i As Integer = 1 To CacheItemList.Count
          Dim removedItem As CacheItem = Nothing
          If CacheItemList.TryTake(removedItem) AndAlso removedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(removedItem)
        Next

        ' Ordering by latest expiry makes the most recently fetched fitting entry win.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A row-capped entry holds incomplete data, so it is reused only when all three filters
          ' match exactly.
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) AndAlso
               GeneralHelpers.ExactMatch(cachedItem.HasAsset, New Boolean?(HasAsset)) AndAlso
               GeneralHelpers.ExactMatch(cachedItem.HasNoAsset, New Boolean?(HasNoAsset)) Then
              newCacheItem = cachedItem
              Exit For
            End If
          Else
            ' A full entry fetched with HasNoAsset False holds rows for both flag values, so it
            ' serves either request and ApplyLinq narrows it. One fetched with True serves only
            ' True.
            If GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) AndAlso
               cachedItem.HasAsset = HasAsset Then
              If Not cachedItem.HasNoAsset OrElse
                 (cachedItem.HasNoAsset = HasNoAsset) Then
                newCacheItem = cachedItem
                Exit For
              End If
            End If
          End If
        Next

        ' MasterData is still Nothing only when no cached entry was chosen.
        If newCacheItem.MasterData Is Nothing Then

          With newCacheItem
            ' Tick values serve as the ID, so two items created within one tick would share it.
            .CacheItemID = DateTime.Now.Ticks
            .QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_Summary)
            .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_Summary)
            .MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_Summary)
          End With

          Dim conn As New Framework.Connection
          Dim comm As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim fetchStart As Long = DateTime.Now.Ticks

          newCacheItem.Parameters = newCacheItem.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()
            ' A failed open raises an exception that the general Catch hands to Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            comm = New SqlCommand With {
                   .Connection = conn.Conn,
                   .CommandType = CommandType.StoredProcedure,
                   .CommandTimeout = newCacheItem.QueryTimeout,
                   .CommandText = newCacheItem.ProcName}

            comm.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
            da.SelectCommand = comm
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' MaxRows is nullable, so when it is Nothing the comparison is Nothing and no capping
            ' happens. With MaxRows 500 and 620 rows, the first 500 are kept and IsMaxRows is set.
            Dim MaxRowsExceeded = dt.Rows.Count > newCacheItem.MaxRows
            If MaxRowsExceeded Then
              newCacheItem.IsMaxRows = True
              dt = (From row In dt.AsEnumerable Take newCacheItem.MaxRows.Value).CopyToDataTable
            End If
            newCacheItem.MasterData = dt
            CacheItemList.Add(newCacheItem)
            newCacheItem.Finalise(ErrorStr, fetchStart, Nothing, Nothing, Nothing, False)
          Catch e As SqlException
            newCacheItem.Finalise(ErrorStr, fetchStart, Nothing, Nothing, e, False)
          Catch e As Exception
            newCacheItem.Finalise(ErrorStr, fetchStart, Nothing, e, Nothing, False)
          Finally
            ' Connection and adapter are released whether the fetch succeeded or failed.
            conn?.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failed fetch is returned as it is, skipping the max-rows callback and the filtering
          ' copy.
          If Not newCacheItem.Success Then Return newCacheItem
        End If

        ' Fires for row-capped results whether freshly fetched or taken from the cache.
        If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

        ' The caller's HasNoAsset is passed so a broader cached entry is filtered down.
        Return newCacheItem.ApplyLinq(HasNoAsset)

      Finally
        ' Runs on every exit path, including the early return, although the show callback is only
        ' invoked when fetching.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
