Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.DispatchOrder_InvalidImport

  ''' <summary>
  ''' Data access for the invalid import rows of one dispatch order. Each Get reuses a live cached
  ''' item with the same DispatchOrderID, or else loads a new one through the stored procedure.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. Expired items are only looked for at the start of
    ''' a Get, not on a timer.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DispatchOrder_InvalidImport"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID. No match and duplicate IDs both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Returns the cached item or a freshly loaded one. When the load fails, the returned item has
    ''' Success False and was never added to the cache.
    ''' </summary>
    Public Function [Get](Optional DispatchOrderID As Nullable(Of Integer) = Nothing) As CacheItem

      'Get a valid cache item to read from.
      Dim c As New CacheItem(DispatchOrderID)
      c.ProcName = "usp_GetDispatchOrder_InvalidImport"
      c.RootName = "DispatchOrder_InvalidImport"
      c.RootDisplayName = "DispatchOrder_InvalidImport"
      Dim displayName As String = Nothing

      ' Set before the cache lookup, so a call answered from cache still counts as activity.
      APSV.LastActivityDateTime = DateTime.Now()

      Try

        'Expire out-of-date cache items, to ensure fresh data is read from db.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now() Then CacheItemList.Add(item)
        Next

        'Get existing cache item, to query/read from, by matching parameters, otherwise fetch a new cache item and add to collection for future caching.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

          ' With DispatchOrderID as the only key, both branches apply the same exact match. The
          ' loop runs by ExpiryDateTime descending, so the newest matching item wins.
          If item.IsMaxRows Then

            'The latest available cache item, which stores the max no of rows, can be used (i.e. only need to exact match on union criteria).
            '(Providing a cache item exists in the currently cache, for the last X minutes, that stores the max no of rows,
            'then we can safely assume that the currently cached collection can be re-used for this general lookup for the next X minutes.
            If item.DispatchOrderID.ExactMatch(DispatchOrderID) Then
              ' A reused item already has MasterData, so the load block below is skipped.
              c = item
              Exit For
            End If

          Else

            'A matching cache item is found,
            'and now only needs to match by 'union criteria' (i.e. if item stores more records than (partial) API call needs (i.e max rows),
            'then, assuming it previously satisfied any/all 'intersect criteria',
            'it will satisfy this (partial). The (partial) results only need to be up-to-date for the last X minutes, which they should be,
            'since it's a valid cache item, not expired - and the result set is < max rows sample.
            '( (the currently cached collection result-set should still be valid (providing it started recording < X minutes ago)
            '(and if it counts fewer than rows than just ask for, doesn't mean that the count cannot be greater;
            'it is simply a recording of that result at that existing time. A request for total of rows,
            'that are delivered via multiple successive/linked partial API calls,
            'might result in that total now being a different figure, but that's why we only trust cached collection for the last X minutes).
            '(So we need to match on 'minimum intersect criteria' for an older (but not out of date) cache item
            'that counted at least as many rows as requested here (and so might still satisfy the matching
            'of all the actual rows needed for the last X minutes).

            If item.DispatchOrderID.ExactMatch(DispatchOrderID) Then
              c = item
              Exit For
            End If

          End If

        Next

        ' MasterData is Nothing only for the new item built above. Every item in CacheItemList had
        ' MasterData set before it was added.
        If c.MasterData Is Nothing Then

          ' The current tick count becomes the ID. CacheExists relies on it being unique among
          ' cached items.
          c.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry and row cap are read on every load. A changed setting affects new
          ' loads only; cached items keep the values they were loaded with.
          c.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_InvalidImport)
          c.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_InvalidImport)
          c.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_InvalidImport)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adp As New SqlDataAdapter
          Dim dt As New DataTable
          ' Finalise receives this start tick on the success path and on both failure paths.
          Dim loadDtStart As Long = DateTime.Now.Ticks

          'Stored procs will handle any parameter defaults (and server general settings).
          c.Parameters = c.SQLParameters

          Try

            ' Shown only when the database is actually queried. The outer Finally hides it on
            ' every path, including cache hits.
            APSV.ShowDALHourGlass?.Invoke()

            ' OpenConn reports failure by returning False. The throw sends it to the general
            ' Catch, so Finalise records ConnectionError.
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = c.QueryTimeout, .CommandText = c.ProcName}
            cmd.Parameters.AddRange(c.SQLParameters.ToArray)
            adp.SelectCommand = cmd

            ' BeginLoadData turns off notifications, index upkeep and constraints during Fill.
            ' EndLoadData turns them back on.
            dt.BeginLoadData()
            adp.Fill(dt)
            dt.EndLoadData()

            Dim currentRowCount = dt.Rows.Count

            ' MaxRows is nullable. With no value the comparison is not True, so nothing is capped.
            ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are kept and
            ' IsMaxRows is set.
            If currentRowCount > c.MaxRows Then

              'Mark the cached results as but a sample of all results, since the stored proc used max rows as a filter,
              'and therefore, as well as keeping a sample cached here, we also avoid all the unnecessary row parsing above in such cases (too).
              c.IsMaxRows = True

              'Only cache the sample of rows, which are the top max rows rows (by default, according to the current sort order).
              dt = dt.AsEnumerable().Take(c.MaxRows.Value).CopyToDataTable()

            End If

            'Update Master Data in cache.
            c.MasterData = dt

            'Add fresh (unpopulated) item to global cache (before actually assigning myCache data from ds)
            'in order to block other calls to the same myCache (to prevent many db fetches for the same raw myCache data),
            'so they have to wait for the one fetch to populate this new myCache item
            'AND THEN, when they await the thread become unlocked,
            'they find a matching myCache items, and so then use the cached data, from the newly added and populated cache item,
            'and only then (as the item added is unpopulated until db fetch is complete) does the thread become unlocked for read also
            CacheItemList.Add(c)

            'Stop looking for cache item on loading data first time (prototype caching of data), and finalise the cache item
            c.Finalise(displayName, loadDtStart, Nothing, Nothing, Nothing, False)

          Catch sqlexp As SqlException

            'Stop looking for cache item on loading data first time (prototype caching of data), and finalise the cache item
            c.Finalise(displayName, loadDtStart, Nothing, Nothing, sqlexp, False)

          Catch ex As Exception

            'Stop looking for cache item on loading data first time (prototype caching of data), and finalise the cache item
            c.Finalise(displayName, loadDtStart, Nothing, ex, Nothing, False)

          Finally

            'Close connection
            If conn IsNot Nothing Then conn.CloseConn()
            ' conn and adp are created at declaration, so neither is Nothing here.
            conn.Dispose()
            adp.Dispose()

          End Try                     'non-cached Fill

          ' Add comes after Fill in the Try, so a failed load leaves the cache unchanged and the
          ' caller gets the failed item.
          If c.Success = False Then
            Return c
          End If

        End If 'cache is nothing 

        ' Raised both for fresh loads and for cache hits on a capped item, so the handler sees
        ' every capped result.
        If c.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(c)
        End If

        ' This is the same instance held in CacheItemList, and its MasterData is the cached table
        ' itself.
        Return c

      Finally

        ' Runs on the early return for a failed load too, and on cache hits where the hourglass
        ' was never shown.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class 'API

End Namespace 'GALROREN.Common.DAL.Silos.DispatchOrder_InvalidImport

Namespace Silos.DispatchOrder_DispatchList

  ''' <summary>
  ''' Data access for dispatch order lists by dispatched date range, client and transport-cost flag.
  ''' Uncapped cached results can serve narrower client or flag requests, and ApplyLinq then
  ''' refilters them.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DispatchOrder_DispatchList"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Dates and client may be Nothing and the flag defaults to False. Each is passed to the
    ''' procedure as given.
    ''' </summary>
    Public Function [Get](Optional DispatchedDateFrom As Nullable(Of DateTime) = Nothing,
                          Optional DispatchedDateTo As Nullable(Of DateTime) = Nothing,
                          Optional ConsignmentClientID As Nullable(Of Integer) = Nothing,
                          Optional HasNonZeroTransportCostDispatchLoadOrder As Boolean = False) As CacheItem

      'Get a valid cache item to read from.
      Dim c As New CacheItem(DispatchedDateFrom, DispatchedDateTo, ConsignmentClientID, HasNonZeroTransportCostDispatchLoadOrder)
      c.ProcName = "usp_GetDispatchOrder_DispatchList"
      c.RootName = "DispatchOrder_DispatchList"
      c.RootDisplayName = "DispatchOrder_DispatchList"
      Dim displayName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now()

      Try

        'Expire out-of-date cache items, to ensure fresh data is read from db.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now() Then CacheItemList.Add(item)
        Next

        'Get existing cache item, to query/read from, by matching parameters, otherwise fetch a new cache item and add to collection for future caching.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

          ' A capped item holds only the first MaxRows rows, so refiltering it could drop rows the
          ' request needs. It is reused only when all four keys match exactly.
          If item.IsMaxRows Then

            'The latest avaialable cache item, which stores the max no of rows, can be used (i.e. only need to exact match on union criteria).
            '(Providing a cache item exists in the currently cache, for the last X minutes, that stores the max no of rows,
            'then we can safely assume that the currently cached collection can be re-used for this general lookup for the next X minutes.
            If item.DispatchedDateFrom.ExactMatch(DispatchedDateFrom) AndAlso
               item.DispatchedDateTo.ExactMatch(DispatchedDateTo) AndAlso
               item.ConsignmentClientID.ExactMatch(ConsignmentClientID) AndAlso
               item.HasNonZeroTransportCostDispatchLoadOrder.ExactMatch(HasNonZeroTransportCostDispatchLoadOrder) Then
              c = item
              Exit For
            End If

          Else

            'A matching cache item is found,
            'and now only needs to match by 'union criteria' (i.e. if item stores more records than (partial) API call needs (i.e max rows),
            'then, assuming it previously satisfied any/all 'intersect criteria',
            'it will satisfy this (partial). The (partial) results only need to be up-to-date for the last X minutes, which they should be,
            'since it's a valid cache item, not expired - and the result set is < max rows sample.
            '( (the currently cached collection result-set should still be valid (providing it started recording < X minutes ago)
            '(and if it counts fewer than rows than just ask for, doesn't mean that the count cannot be greater;
            'it is simply a recording of that result at that existing time. A request for total of rows,
            'that are delivered via multiple successive/linked partial API calls,
            'might result in that total now being a different figure, but that's why we only trust cached collection for the last X minutes).
            '(So we need to match on 'minimum intersect criteria' for an older (but not out of date) cache item
            'that counted at least as many rows as requested here (and so might still satisfy the matching
            'of all the actual rows needed for the last X minutes).

            If item.DispatchedDateFrom.ExactMatch(DispatchedDateFrom) AndAlso
               item.DispatchedDateTo.ExactMatch(DispatchedDateTo) Then
              ' The dates must match exactly. An uncapped item loaded without a client holds every
              ' client for those dates, so it can serve any client. Example: an item with client
              ' Nothing serves a request for client 42.
              If item.ConsignmentClientID Is Nothing OrElse item.ConsignmentClientID.ExactMatch(ConsignmentClientID) Then
                ' An item loaded with the flag False can serve either flag value, because
                ' ApplyLinq treats False as no filter. An item loaded with True serves only True
                ' requests.
                If item.HasNonZeroTransportCostDispatchLoadOrder = False OrElse
                   item.HasNonZeroTransportCostDispatchLoadOrder = HasNonZeroTransportCostDispatchLoadOrder Then
                  c = item
                  Exit For
                End If
              End If
            End If

          End If

        Next

        If c.MasterData Is Nothing Then

          c.CacheItemID = DateTime.Now.Ticks
          ' Read on every load; cached items keep the values they were loaded with.
          c.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_DispatchList)
          c.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_DispatchList)
          c.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_DispatchList)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adp As New SqlDataAdapter
          Dim dt As New DataTable
          Dim loadDtStart As Long = DateTime.Now.Ticks

          'Stored procs will handle any parameter defaults (and server general settings).
          c.Parameters = c.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = c.QueryTimeout, .CommandText = c.ProcName}
            cmd.Parameters.AddRange(c.SQLParameters.ToArray)
            adp.SelectCommand = cmd

            dt.BeginLoadData()
            adp.Fill(dt)
            dt.EndLoadData()

            Dim currentRowCount = dt.Rows.Count

            ' Unset MaxRows caps nothing. Example: MaxRows 500 and 620 rows keep 500 rows and set
            ' IsMaxRows.
            If currentRowCount > c.MaxRows Then

              'Mark the cached results as but a sample of all results, since the stored proc used max rows as a filter,
              'and therefore, as well as keeping a sample cached here, we also avoid all the unnecessary row parsing above in such cases (too).
              c.IsMaxRows = True

              'Only cache the sample of rows, which are the top max rows rows (by default, according to the current sort order).
              dt = dt.AsEnumerable().Take(c.MaxRows.Value).CopyToDataTable()

            End If

            'Update Master Data in cache.
            c.MasterData = dt

            'Add fresh (unpopulated) item to global cache (before actually assigning myCache data from ds)
            'in order to block other calls to the same myCache (to prevent many db fetches for the same raw myCache data),
            'so they have to wait for the one fetch to populate this new myCache item
            'AND THEN, when they await the thread become unlocked,
            'they find a matching myCache items, and so then use the cached data, from the newly added and populated cache item,
            'and only then (as the item added is unpopulated until db fetch is complete) does the thread become unlocked for read also
            CacheItemList.Add(c)

            'Stop looking for cache item on loading data first time (prototype caching of data), and finalise the cache item
            c.Finalise(displayName, loadDtStart, Nothing, Nothing, Nothing, False)

          Catch sqlexp As SqlException

            'Stop looking for cache item on loading data first time (prototype caching of data), and finalise the cache item
            c.Finalise(displayName, loadDtStart, Nothing, Nothing, sqlexp, False)

          Catch ex As Exception

            'Stop looking for cache item on loading data first time (prototype caching of data), and finalise the cache item
            c.Finalise(displayName, loadDtStart, Nothing, ex, Nothing, False)

          Finally

            'Close connection
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adp.Dispose()

          End Try                     'non-cached Fill

          ' The failed item was never added to the cache, so it is returned without filtering.
          If c.Success = False Then
            Return c
          End If

        End If 'cache is nothing 

        ' Raised for both fresh and cached capped items.
        If c.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(c)
        End If
        'Get the data from the maxRows (if any) cache sample, then re-apply criteria (if any).
        'For the least variability of programmability with stored proc, the cache may either store a sample or all available, 
        'and the code here, used to query/read the cache just re-filters the sample minimum intersect results as required.
        Return c.ApplyLinq(ConsignmentClientID, HasNonZeroTransportCostDispatchLoadOrder)

      Finally

        ' Runs on every path, including the early return and cache hits.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class 'API

End Namespace 'GALROREN.Common.DAL.Silos.DispatchOrder_DispatchList
