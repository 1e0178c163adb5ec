' Serves stocktake-location item-count rows through an in-memory cache in front of a stored
' procedure. Get first drops expired entries from CacheItemList, then reuses the entry with the
' latest expiry whose location ID matches. Only on a miss does it open a connection, fill a
' DataTable, cap the table at MaxRows and add the entry to the list. Every query uses the
' credentials given to the constructor, and the APSV activity-time, hourglass and max-rows hooks
' are called around the work.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeStockLocation_StocktakeItemCount
  Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. It holds only entries that loaded without an
    ''' exception, because Add is skipped when the fill throws.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached entry carries this ID; zero matches, or two or more, give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)()
      CacheName = "StocktakeStockLocation_StocktakeItemCount"
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The ID, even when Nothing, serves both as the cache key and as the procedure's parameter
    ''' value.
    ''' </summary>
    Public Function [Get](Optional StocktakeStockLocationID As Integer? = Nothing) As CacheItem
      Dim cacheEntry As New CacheItem(StocktakeStockLocationID)
      cacheEntry.ProcName = "usp_GetStocktakeStockLocation_StocktakeItemCount"
      cacheEntry.RootName = "StocktakeStockLocation_StocktakeItemCount"
      cacheEntry.RootDisplayName = "StocktakeStockLocation_StocktakeItemCount"
      Dim errorMessage As String = Nothing
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
      Try
        ' Takes each entry out once and puts it back only when its ExpiryDateTime is still later
        ' than now, so expired entries drop out. With three entries and one expired, two remain.
        For i As Integer = 1 To CacheItemList.Count
          Dim expired As CacheItem = Nothing
          If CacheItemList.TryTake(expired) AndAlso DateTime.Compare(expired.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expired)
        Next

        ' Latest expiry first, so the freshest match wins. Capped and uncapped entries match on
        ' the same exact-ID test.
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

        ' A newly built entry has no MasterData, so this branch is the cache miss. A reused entry
        ' goes straight to the max-rows check.
        If cacheEntry.MasterData Is Nothing Then
          ' The tick count becomes the ID that the default CacheExists property looks up.
          cacheEntry.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry minutes and row cap come from per-procedure settings looked up by this
          ' enum value.
          cacheEntry.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StocktakeItemCount)
          cacheEntry.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StocktakeItemCount)
          cacheEntry.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StocktakeItemCount)
          Dim connection As New GALROREN.Common.DAL.Framework.Connection()
          Dim command As SqlCommand
          Dim adapter As New SqlDataAdapter()
          Dim table As New DataTable()
          Dim startTicks As Long = DateTime.Now.Ticks
          ' SQLParameters builds a new list on each read, so the stored Parameters and the
          ' command's parameters are separate lists.
          cacheEntry.Parameters = cacheEntry.SQLParameters
          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            ' A failed open is raised as an exception so that it reaches Finalise by the same path
            ' as query errors.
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
            ' If MaxRows is Nothing, the comparison yields Nothing, which If treats as False, so
            ' no cap applies. With MaxRows 500 and 730 rows, the first 500 are kept and IsMaxRows
            ' is set.
            If table.Rows.Count > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              table = table.AsEnumerable().Take(cacheEntry.MaxRows.Value).CopyToDataTable()
            End If
            cacheEntry.MasterData = table
            ' Added before Finalise and only when nothing has thrown, so failed loads are never
            ' cached.
            CacheItemList.Add(cacheEntry)
            cacheEntry.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            cacheEntry.Finalise(errorMessage, startTicks, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            cacheEntry.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
          Finally
            ' Runs on success and failure alike, releasing the connection and the adapter each
            ' time.
            If connection IsNot Nothing Then
              connection.CloseConn()
            End If
            connection.Dispose()
            adapter.Dispose()
          End Try
          ' Failed entries return here without calling the max-rows hook; the outer Finally still
          ' hides the hourglass.
          If Not cacheEntry.Success Then
            Return cacheEntry
          End If
        End If

        ' Runs for both new and reused capped entries, so the hook fires on every Get that returns
        ' truncated data.
        If cacheEntry.IsMaxRows Then
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If
        Return cacheEntry
      Finally
        ' Invoked on every exit, including the early failure return and cache hits where the
        ' hourglass was never shown.
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
