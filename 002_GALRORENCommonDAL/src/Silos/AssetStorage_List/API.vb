' Serves the asset storage list from an in-memory cache of earlier query results, and runs the
' stored procedure only when no cached entry fits the request. Get first purges expired entries
' from the shared collection, then scans the remaining entries, latest expiry first, for one whose
' filters fit. On a miss it queries the database, caps the rows, caches the result and records the
' outcome through Finalise. Every successful result is passed through ApplyLinq with the requested
' model and type IDs. The hide-hourglass callback always runs in the outer Finally.
Imports System.Data
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetStorage_List
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = NameOf(AssetStorage_List)

  Default ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one entry has this ID, so duplicate IDs also give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional FromDate As Date? = Nothing, Optional ToDate As Date? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing) As CacheItem

    Dim item As New CacheItem(FromDate, ToDate, AssetModelID, AssetTypeID, ConsignmentClientID) With {.ProcName = "usp_GetAssetStorage_List", .RootName = NameOf(AssetStorage_List), .RootDisplayName = NameOf(AssetStorage_List)}
    Dim failureMessage As String = Nothing

    APSV.LastActivityDateTime = Date.Now

    Try

      ' The count is taken once, so each entry is taken and re-queued at most once; unexpired
      ' entries go back to the end and expired ones are dropped. TryTake failing means the
      ' collection has emptied.
      For i As Integer = 1 To CacheItemList.Count
        Dim headItem As CacheItem = Nothing
        If Not CacheItemList.TryTake(headItem) Then Exit For
        If headItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(headItem)
      Next

      ' A truncated (IsMaxRows) entry is reused only when all five filters match exactly. A full
      ' entry may have no model or type ID and still serve a request that has one, because
      ' ApplyLinq then receives the requested IDs.
      For Each ci In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
        If ci.IsMaxRows Then
          If Not ExactMatch(ci.FromDate, FromDate) OrElse Not ExactMatch(ci.ToDate, ToDate) OrElse Not ExactMatch(ci.AssetModelID, AssetModelID) OrElse Not ExactMatch(ci.AssetTypeID, AssetTypeID) OrElse Not ExactMatch(ci.ConsignmentClientID, ConsignmentClientID) Then
            Continue For
          Else
            item = ci
            Exit For
          End If
        Else
          If ExactMatch(ci.FromDate, FromDate) AndAlso ExactMatch(ci.ToDate, ToDate) AndAlso (Not ci.AssetModelID.HasValue OrElse ExactMatch(ci.AssetModelID, AssetModelID)) AndAlso (Not ci.AssetTypeID.HasValue OrElse ExactMatch(ci.AssetTypeID, AssetTypeID)) AndAlso ExactMatch(ci.ConsignmentClientID, ConsignmentClientID) Then
            item = ci
            Exit For
          End If
        End If
      Next

      ' MasterData is still Nothing only when no cached entry was chosen.
      If item.MasterData Is Nothing Then

        ' The current tick count serves as the cache ID.
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStorage_List)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStorage_List)
        item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStorage_List)

        Dim conn As New Connection

        Dim sqlAdaptor As New SqlDataAdapter
        Dim dt As New DataTable
        Dim clockStart As Long = Date.Now.Ticks

        item.Parameters = item.SQLParameters

        Try

          APSV.ShowDALHourGlass?.Invoke

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          Dim cmd As New SqlCommand() With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = item.QueryTimeout,
            .CommandText = item.ProcName
            }

          cmd.Parameters.AddRange(item.SQLParameters.ToArray)

          sqlAdaptor.SelectCommand = cmd

          dt.BeginLoadData()
          sqlAdaptor.Fill(dt)
          dt.EndLoadData()

          Dim returnedRows = dt.Rows.Count
          ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500 rows are
          ' kept. If MaxRows is Nothing, the comparison is not True and nothing is cut.
          If returnedRows > item.MaxRows Then
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
          End If

          item.MasterData = dt
          ' The item is cached only on this success path, so failed queries are never reused.
          CacheItemList.Add(item)
          item.Finalise(failureMessage, clockStart, Nothing, Nothing, Nothing, False)
        Catch ex1 As SqlException
          item.Finalise(failureMessage, clockStart, Nothing, Nothing, ex1, False)
        Catch ex2 As Exception
          item.Finalise(failureMessage, clockStart, Nothing, ex2, Nothing, False)
        Finally
          conn?.CloseConn()
          conn.Dispose()
          sqlAdaptor.Dispose()
        End Try

        ' A failed item is returned without ApplyLinq or the max-rows handler.
        If Not item.Success Then Return item

      End If

      ' Runs for new and cached truncated items alike, on every call that returns one.
      If item.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If

      Return item.ApplyLinq(AssetModelID, AssetTypeID)

    Finally
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function

End Class
End Namespace
