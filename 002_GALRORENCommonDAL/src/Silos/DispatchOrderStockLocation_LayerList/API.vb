' Serves rows from usp_GetDispatchOrderStockLocation_LayerList, caching results keyed by
' DispatchOrderID and StockCageStockLocationName within each API instance. Get purges expired
' entries and then looks for a live entry whose keys match the arguments. On a miss, it loads
' settings, queries the database with the two values as parameters, trims the result to the row
' limit and caches it. Outcomes, including failures, are recorded through Finalise. Optional APSV
' callbacks handle the hourglass and truncated results.
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderStockLocation_LayerList
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrderStockLocation_LayerList"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Both arguments are optional; Nothing is a key value in its own right, sent to the procedure
    ''' and compared against cached entries.
    ''' </summary>
    Public Function [Get](Optional DispatchOrderID? As Integer = Nothing, Optional StockCageStockLocationName As String = Nothing) As CacheItem

      Dim item As New CacheItem(DispatchOrderID, StockCageStockLocationName)
      With item
        .ProcName = "usp_GetDispatchOrderStockLocation_LayerList"
        .RootName = "DispatchOrderStockLocation_LayerList"
        .RootDisplayName = "DispatchOrderStockLocation_LayerList"
      End With

      Dim SessionAuthenticationToken As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now

      Try

        'Remove all expired items from the cache
        For i As Integer = 1 To Me.CacheItemList.Count
          ' Count is read once, so each starting entry is taken once and re-added only if it
          ' expires after now: five entries with two expired leave three.
          Dim expiredItem As CacheItem = Nothing
          If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(expiredItem)
        Next

        'Locate the cache item and check it is still in date
        For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
          ' Entries are tried longest-lived first. Truncated entries match through
          ' GeneralHelpers.ExactMatch on both keys. Complete entries use VB's = for the name,
          ' under which Nothing and an empty string are equal.
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) AndAlso
             GeneralHelpers.ExactMatch(cachedItem.StockCageStockLocationName, StockCageStockLocationName) Then
              item = cachedItem
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) AndAlso
             cachedItem.StockCageStockLocationName = StockCageStockLocationName Then
              item = cachedItem
              Exit For
            End If
          End If
        Next

        'If the cache item was not found then instantiate a new one
        If item.MasterData Is Nothing Then

          With item
            ' Ticks give the new entry the ID that CacheExists searches for.
            .CacheItemID = DateTime.Now.Ticks
            .QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_LayerList)
            .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_LayerList)
            .MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_LayerList)
          End With

          'Execute the sql command to fill the master dataset.
          Dim dalConnection As New Connection
          Dim command As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim queryStartTicks As Long = DateTime.Now.Ticks

          ' SQLParameters builds a fresh list on every read, so the item and the command hold
          ' separate lists.
          item.Parameters = item.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()
            If dalConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dalConnection.ConnectionError)
            command = New SqlCommand With {.Connection = dalConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
            command.Parameters.AddRange(item.SQLParameters.ToArray)
            adapter.SelectCommand = command

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count
            ' With MaxRows 200 and 350 rows, the first 200 are kept and IsMaxRows is set, which
            ' changes how later lookups match this entry.
            If rowCount > item.MaxRows Then
              item.IsMaxRows = True
              dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
            End If

            'Store the data (and a snapshot of the parameters) in the Cache dataset
            item.MasterData = dt
            Me.CacheItemList.Add(item)

            item.Finalise(SessionAuthenticationToken, queryStartTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            item.Finalise(SessionAuthenticationToken, queryStartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            item.Finalise(SessionAuthenticationToken, queryStartTicks, Nothing, ex, Nothing, False)
          Finally
            If dalConnection IsNot Nothing Then dalConnection.CloseConn()
            dalConnection.Dispose()
            adapter.Dispose()
          End Try

          If item.Success = False Then Return item

        End If

        ' Also raised on cache hits whenever the returned entry was truncated.
        If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
        Return item
      Finally
        ' Runs on every exit, even when no query was made.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class
End Namespace
