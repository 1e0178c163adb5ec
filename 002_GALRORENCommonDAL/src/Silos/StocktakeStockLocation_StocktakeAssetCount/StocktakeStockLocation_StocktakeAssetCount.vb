' Serves stocktake location asset counts from a per-instance in-memory cache and queries the
' database only when no cached item matches. Get first purges expired items from the
' BlockingCollection, then returns the first remaining item whose location key matches. On a miss
' it reads the timeout, expiry and row-limit settings, fills a DataTable from the stored
' procedure, trims it, caches it and finalises it. The hide-hourglass callback sits in an outer
' Finally, so it fires on every exit, including cache hits where show never ran.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums

Namespace Silos.StocktakeStockLocation_StocktakeAssetCount
Public Class API
  Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

  Friend Property CacheItemList As BlockingCollection(Of CacheItem)
  Friend Property CacheName As String

  ''' <summary>
  ''' True only when exactly one cached item has this ID, so no match and duplicates both give
  ''' False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
    End Get
  End Property

  Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
    CacheItemList = New BlockingCollection(Of CacheItem)
    CacheName = "StocktakeStockLocation_StocktakeAssetCount"
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional StocktakeStockLocationID As Integer? = Nothing) As CacheItem
    Dim result As New CacheItem(StocktakeStockLocationID)
    result.ProcName = "usp_GetStocktakeStockLocation_StocktakeAssetCount"
    result.RootName = "StocktakeStockLocation_StocktakeAssetCount"
    result.RootDisplayName = "StocktakeStockLocation_StocktakeAssetCount"
    Dim message As String = Nothing
    GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

    Try
      ' Each item is taken once and put back only if its expiry is still later than now, so one
      ' pass drops every expired entry; the count is read when the loop starts.
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso DateTime.Compare(expiredItem.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expiredItem)
      Next

      ' Latest expiry comes first, so the newest matching item is returned and replaces the
      ' freshly built result.
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If cachedItem.IsMaxRows Then
          If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then
            result = cachedItem
            Exit For
          End If
        ElseIf GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then
          result = cachedItem
          Exit For
        End If
      Next

      ' Items enter the cache only after MasterData is set, so this branch runs on a miss.
      If result.MasterData Is Nothing Then
        ' The tick count doubles as the item's ID, which CacheExists searches for.
        result.CacheItemID = DateTime.Now.Ticks
        result.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StocktakeAssetCount)
        result.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StocktakeAssetCount)
        result.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StocktakeAssetCount)
        Dim connection As New DAL.Framework.Connection
        Dim command As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim table As New DataTable
        Dim startTicks As Long = DateTime.Now.Ticks
        result.Parameters = result.SQLParameters

        Try
          GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If
          command = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          command.Parameters.AddRange(result.SQLParameters.ToArray())
          adapter.SelectCommand = command
          table.BeginLoadData()
          adapter.Fill(table)
          table.EndLoadData()
          ' With MaxRows 500 and 620 rows back, IsMaxRows is set and only the first 500 rows are
          ' kept and cached.
          If table.Rows.Count > result.MaxRows Then
            result.IsMaxRows = True
            table = table.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable()
          End If
          result.MasterData = table
          ' Only a fill that raised no exception is cached; errors go to the Catch blocks, which
          ' finalise without adding.
          CacheItemList.Add(result)
          result.Finalise(message, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlException
          result.Finalise(message, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          result.Finalise(message, startTicks, Nothing, ex, Nothing, False)
        Finally
          If connection IsNot Nothing Then
            connection.CloseConn()
          End If
          connection.Dispose()
          adapter.Dispose()
        End Try

        ' A failed query is returned at once, uncached and without the max-rows callback.
        If Not result.Success Then
          Return result
        End If
      End If

      ' Fires for both fresh and cached truncated results.
      If result.IsMaxRows Then
        GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)
      End If
      Return result
    Finally
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class

Public Class CacheExpiry
End Class
End Namespace
