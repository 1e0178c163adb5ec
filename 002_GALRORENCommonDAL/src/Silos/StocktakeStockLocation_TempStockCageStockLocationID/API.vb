' Serves the temp stock cage row for a stocktake stock location through an in-memory cache placed
' before a stored procedure. Each Get purges expired entries from CacheItemList and looks for the
' latest-expiring entry with the same location ID. Only when none exists does it query the
' database with the constructor's credentials, truncate the result to MaxRows and store the entry.
' The APSV hooks record activity time, show and hide an hourglass, and receive entries whose data
' was capped.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_TempStockCageStockLocationID
  Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared across Get calls on this instance. Entries are added only after a fill that threw
    ''' nothing, so the list never holds failed loads.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Gives True only for exactly one entry with this ID; no match, or duplicates, give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)()
      CacheName = "StocktakeStockLocation_TempStockCageStockLocationID"
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The location ID, Nothing included, is used both to find a cached entry and as the procedure
    ''' argument.
    ''' </summary>
    Public Function [Get](Optional StocktakeStockLocationID As Integer? = Nothing) As CacheItem
      Dim cacheEntry As New CacheItem(StocktakeStockLocationID)
      cacheEntry.ProcName = "usp_GetStocktakeStockLocation_TempStockCageStockLocationID"
      cacheEntry.RootName = "StocktakeStockLocation_TempStockCageStockLocationID"
      cacheEntry.RootDisplayName = "StocktakeStockLocation_TempStockCageStockLocationID"
      Dim errorMessage As String = Nothing
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
      Try
        ' Cycles through the current count of entries once, returning to the list only those whose
        ' ExpiryDateTime lies in the future. Four entries with two expired leave two.
        For i As Integer = 1 To CacheItemList.Count
          Dim expired As CacheItem = Nothing
          If CacheItemList.TryTake(expired) AndAlso DateTime.Compare(expired.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expired)
        Next

        ' Ordering by descending expiry makes the freshest match win. The capped and uncapped
        ' branches apply the same exact-ID match.
        For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cached.IsMaxRows Then
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cached.StocktakeStockLocationID, StocktakeStockLocationID) Then
              cacheEntry = cached
              Exit For
            End If
          ElseIf GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cached.StocktakeStockLocationID, StocktakeStockLocationID) Then
            cacheEntry = cached
            Exit For
          End If
        Next

        ' Only a new entry lacks MasterData, so this is the miss path. A hit skips to the max-rows
        ' check below.
        If cacheEntry.MasterData Is Nothing Then
          ' The tick count becomes the ID that CacheExists searches for.
          cacheEntry.CacheItemID = DateTime.Now.Ticks
          ' The timeout, cache lifetime and row cap all come from settings tied to this
          ' procedure's enum value.
          cacheEntry.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_TempStockCageStockLocationID)
          cacheEntry.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_TempStockCageStockLocationID)
          cacheEntry.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_TempStockCageStockLocationID)
          Dim connection As New GALROREN.Common.DAL.Framework.Connection()
          Dim command As SqlCommand
          Dim adapter As New SqlDataAdapter()
          Dim table As New DataTable()
          Dim startTicks As Long = DateTime.Now.Ticks
          ' Each read of SQLParameters creates a new list, so the stored copy and the command's
          ' parameters are not the same list.
          cacheEntry.Parameters = cacheEntry.SQLParameters
          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            ' Turning a failed open into an exception routes it to Finalise like any query
            ' failure.
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(connection.ConnectionError)
            End If
            command = New SqlCommand() With {
              .Connection = connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheEntry.QueryTimeout,
              .CommandText = cacheEntry.ProcName
            }
            command.Parameters.AddRange(cacheEntry.SQLParameters.ToArray())
            adapter.SelectCommand = command
            table.BeginLoadData()
            adapter.Fill(table)
            table.EndLoadData()
            ' A Nothing MaxRows makes the comparison Nothing, which If treats as False, so there
            ' is no cap. With MaxRows 100 and 250 rows, 100 rows are kept and IsMaxRows is set to
            ' True.
            If table.Rows.Count > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              table = table.AsEnumerable().Take(cacheEntry.MaxRows.Value).CopyToDataTable()
            End If
            cacheEntry.MasterData = table
            ' Stored before Finalise and only when no exception occurred, so errors never enter
            ' the cache.
            CacheItemList.Add(cacheEntry)
            cacheEntry.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            cacheEntry.Finalise(errorMessage, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            cacheEntry.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
          Finally
            ' Runs whether the query succeeded or not, closing the connection and disposing of
            ' both objects.
            If connection IsNot Nothing Then
              connection.CloseConn()
            End If
            connection.Dispose()
            adapter.Dispose()
          End Try
          ' On failure the entry is returned at once, skipping the max-rows hook; the outer
          ' Finally still runs.
          If Not cacheEntry.Success Then
            Return cacheEntry
          End If
        End If

        ' Applies to fresh and cached capped entries alike, so every Get returning truncated rows
        ' calls the hook.
        If cacheEntry.IsMaxRows Then
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If
        Return cacheEntry
      Finally
        ' Runs on every exit path, including hits where ShowDALHourGlass was never called.
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
