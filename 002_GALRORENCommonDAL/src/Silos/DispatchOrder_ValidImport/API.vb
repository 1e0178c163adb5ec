' Serves DispatchOrder_ValidImport rows from an in-memory cache, falling back to the
' usp_GetDispatchOrder_ValidImport stored procedure. Get first drops expired entries, then looks
' for a cached item whose DispatchOrderID matches the request. Only on a miss does it open a
' connection, fill a DataTable, cap it at the configured row limit and add the result to
' CacheItemList. Each load, successful or failed, is recorded through CacheItem.Finalise.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_ValidImport

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DispatchOrder_ValidImport"

  ''' <summary>
  ''' True only when exactly one cached item has this ID; no match and duplicate IDs both give
  ''' False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional DispatchOrderID As Integer? = Nothing) As CacheItem
    Dim currentCache As New CacheItem(DispatchOrderID)
    currentCache.ProcName = "usp_GetDispatchOrder_ValidImport"
    currentCache.RootName = "DispatchOrder_ValidImport"
    currentCache.RootDisplayName = "DispatchOrder_ValidImport"
    Dim procedureOwner As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try

      ' The loop bound is read once, so each item present at the start is taken once and put back
      ' only if it has not expired; the default backing queue puts re-added items at the back.
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      ' Newest expiry comes first, so the most recently loaded match wins; in both branches an
      ' item is reused only when its DispatchOrderID matches the request.
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If cachedItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) Then
            Continue For
          End If
          currentCache = cachedItem
          Exit For
        Else
          If GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) Then
            currentCache = cachedItem
            Exit For
          End If
        End If
      Next

      ' A freshly built candidate has no MasterData, so this means no cached match was found.
      If currentCache.MasterData Is Nothing Then
        currentCache.CacheItemID = Date.Now.Ticks
        currentCache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_ValidImport)
        currentCache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_ValidImport)
        currentCache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_ValidImport)

        Dim conn As New Connection()

        Dim sqld As New SqlDataAdapter
        Dim dt As New Data.DataTable
        Dim dtStart As Long = DateTime.Now.Ticks
        currentCache.Parameters = currentCache.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not conn.OpenConn(_appDbCredentials.Server,
                               _appDbCredentials.Database,
                               _appDbCredentials.UserName,
                               _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          Dim sqlc As New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = currentCache.QueryTimeout,
                        .CommandText = currentCache.ProcName}

          sqlc.Parameters.AddRange(currentCache.SQLParameters.ToArray)

          sqld.SelectCommand = sqlc
          dt.BeginLoadData()
          sqld.Fill(dt)
          dt.EndLoadData()

          ' With MaxRows 500 and 620 rows returned, the item is flagged and only the first 500
          ' rows are kept; if MaxRows is Nothing the comparison yields Nothing and no cap applies.
          If dt.Rows.Count > currentCache.MaxRows Then
            currentCache.IsMaxRows = True
            dt = (From dr In dt Take currentCache.MaxRows.Value).CopyToDataTable
          End If
          currentCache.MasterData = dt
          ' Only successful loads reach the cache; a failure skips this line and is returned below
          ' without the max-rows callback.
          CacheItemList.Add(currentCache)
          currentCache.Finalise(procedureOwner, dtStart, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          currentCache.Finalise(procedureOwner, dtStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          currentCache.Finalise(procedureOwner, dtStart, Nothing, ex, Nothing, False)
        Finally
          conn?.CloseConn()
          conn?.Dispose()
          sqld?.Dispose()
        End Try

        If Not currentCache.Success Then
          Return currentCache
        End If
      End If

      If currentCache.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(currentCache)
      End If
      Return currentCache
    Finally
      ' Runs on every exit, including the early return of a failed item.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class

End Namespace
