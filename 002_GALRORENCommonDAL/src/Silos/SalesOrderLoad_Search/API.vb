' Serves sales-order-load search results from an in-memory cache held by each API instance. Get
' first drops expired entries, then looks for a cached entry whose parameters cover the request.
' Only when none is found does it run the search procedure, cut the rows to the configured maximum
' and add the new entry to the cache. Either way the chosen entry goes through ApplyLinq, which
' returns a new item and table apart from the cached one. The hourglass hide callback runs on
' every exit.
Imports System.Collections.Concurrent
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLoad_Search
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Read and rotated by Get and queried by CacheExists; an entry stays until a later Get finds
    ''' it expired, and failed queries are never added.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLoad_Search"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one entry has this ID, so zero entries, or two entries created on
        ' the same tick, give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = False, Optional SalesOrderLoadID As Integer? = Nothing) As CacheItem

      Dim cacheItem As CacheItem = New CacheItem(DBSearchText, IsActive, SalesOrderLoadID)
      cacheItem.ProcName = "usp_GetSalesOrderLoad_Search"
      cacheItem.RootName = "SalesOrderLoad_Search"
      cacheItem.RootDisplayName = "SalesOrderLoad_Search"

      Dim ResultMsg As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try

        'Purge Expired Cache
        For i As Integer = 1 To CacheItemList.Count
          Dim cache As CacheItem = Nothing
          ' Each pass takes one entry and adds it back only if unexpired; added entries go to the
          ' back, so looping Count times checks each starting entry once.
          If CacheItemList.TryTake(cache) AndAlso cache.ExpiryDateTime > Date.Now Then CacheItemList.Add(cache)
        Next

        'Retrieve Cache in descending order of cache time so we get the newest if at same expiry time i.e. making sure we flush out any webcache items first
        For Each cache As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          If cache.IsMaxRows Then
            ' A truncated entry may lack rows, so it is reused only when all three parameters
            ' match exactly.
            If Not GeneralHelpers.ExactMatch(cache.DBSearchText, DBSearchText) OrElse Not GeneralHelpers.ExactMatch(cache.IsActive, IsActive) OrElse Not GeneralHelpers.ExactMatch(cache.SalesOrderLoadID, SalesOrderLoadID) Then
              Continue For
            End If
          Else
            ' A full entry covers broader requests: a cached IsActive of False or a
            ' SalesOrderLoadID of Nothing matches any requested value, and ApplyLinq narrows the
            ' rows later. Example: cached ("abc", False, Nothing) serves ("abc", True, 5). VB
            ' string comparison treats Nothing and an empty string as equal.
            If cache.DBSearchText <> DBSearchText OrElse (cache.IsActive AndAlso cache.IsActive <> IsActive) OrElse (cache.SalesOrderLoadID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cache.SalesOrderLoadID, SalesOrderLoadID)) Then
              Continue For
            End If
          End If

          cacheItem = cache
          Exit For

        Next

        ' MasterData is still unset only when no cached entry was picked, so only then is the
        ' database queried.
        If cacheItem.MasterData Is Nothing Then

          ' The tick value becomes the ID that CacheExists looks up.
          cacheItem.CacheItemID = DateTime.Now.Ticks

          cacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLoad_Search)
          cacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLoad_Search)
          cacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLoad_Search)

          Dim db As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim RunOnDate As Long = Date.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

            'Command Setup
            cmd = New SqlCommand
            cmd.Connection = db.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheItem.QueryTimeout
            cmd.CommandText = cacheItem.ProcName
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            'Retrieve data
            da.SelectCommand = cmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and the
            ' entry is flagged, so it later serves only exact-match requests.
            If dt.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
            End If

            cacheItem.MasterData = dt

            ' Added before Finalise and only on this path, so failed queries are returned below
            ' without being cached.
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(ResultMsg,
                               RunOnDate,
                               Nothing,
                               Nothing,
                               Nothing,
                               False)

          Catch ex As SqlException

            cacheItem.Finalise(ResultMsg,
                               RunOnDate,
                               Nothing,
                               Nothing,
                               ex,
                               False)

          Catch ex As Exception

            cacheItem.Finalise(ResultMsg,
                               RunOnDate,
                               Nothing,
                               ex,
                               Nothing,
                               False)

          Finally

            If db IsNot Nothing Then db.CloseConn()
            db.Dispose()
            da.Dispose()

          End Try

          ' A failed query returns the unfiltered item with its error state and skips the max-rows
          ' callback and ApplyLinq.
          If Not cacheItem.Success Then Return cacheItem

        End If

        If cacheItem.IsMaxRows Then
          Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        ' Filters by the requested IsActive and ID, not the entry's own, so a broader cached entry
        ' is narrowed to this request.
        Return cacheItem.ApplyLinq(IsActive, SalesOrderLoadID)

      Finally

        ' Runs on every path, including cache hits where the hourglass was never shown.
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class
End Namespace
