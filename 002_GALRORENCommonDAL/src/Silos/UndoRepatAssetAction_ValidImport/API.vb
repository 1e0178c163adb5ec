' Serves rows of the usp_GetUndoRepatAssetAction_ValidImport procedure through an in-memory cache
' filtered by owner client. Get removes expired entries and reuses the latest-expiring matching
' entry. It reads from the database only when that entry has no data, capping the result at the
' row limit before caching it. CacheExists finds entries by their tick-based ID.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.UndoRepatAssetAction_ValidImport
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "UndoRepatAssetAction_ValidImport"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials

  End Sub

  Public Function [Get](Optional OwnerClientID As Integer? = Nothing) As CacheItem

    Dim newItem As New CacheItem(OwnerClientID) With {.ProcName = "usp_GetUndoRepatAssetAction_ValidImport", .RootName = "UndoRepatAssetAction_ValidImport", .RootDisplayName = "UndoRepatAssetAction_ValidImport"}

    Dim errMessage As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try

      ' One pass over the entries: the default BlockingCollection is queue-backed, so TryTake
      ' removes from the front and Add puts unexpired entries back at the end, while expired ones
      ' are discarded.
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      ' Sorted newest-expiring first, so the most recently loaded match is reused; both branches
      ' take the first entry ExactMatch accepts and skip all others.
      For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If existingItem.IsMaxRows Then
          If ExactMatch(existingItem.OwnerClientID, OwnerClientID) Then
            newItem = existingItem
          Else
            Continue For
          End If
        Else
          If ExactMatch(existingItem.OwnerClientID, OwnerClientID) Then
            newItem = existingItem
          Else
            Continue For
          End If
        End If
        Exit For
      Next

      If newItem.MasterData Is Nothing Then
        ' Tick-based ID that CacheExists looks up.
        newItem.CacheItemID = Date.Now.Ticks
        newItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetUndoRepatAssetAction_ValidImport)
        newItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetUndoRepatAssetAction_ValidImport)
        newItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetUndoRepatAssetAction_ValidImport)

        Dim conn As New Connection
        Dim myCommand As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dt As New DataTable
        Dim startDate = Date.Now.Ticks
        newItem.Parameters = newItem.SQLParameters

        Try
          'Show the Hourglass
          APSV.ShowDALHourGlass?.Invoke()

          ' A failed open is thrown so the generic catch passes ConnectionError to Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          myCommand = New SqlCommand
          myCommand.Connection = conn.Conn
          myCommand.CommandType = CommandType.StoredProcedure
          myCommand.CommandTimeout = newItem.QueryTimeout
          myCommand.CommandText = newItem.ProcName
          myCommand.Parameters.AddRange(newItem.SQLParameters.ToArray)
          adapter.SelectCommand = myCommand

          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          'Check number of rows returned, if > max then trim rowset
          Dim rowCount = dt.Rows.Count
          ' MaxRows is nullable; if it is Nothing the comparison yields Nothing and no trim
          ' happens. Example: MaxRows 200 with 350 rows returned keeps the first 200 and sets
          ' IsMaxRows.
          If rowCount > newItem.MaxRows Then
            newItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(newItem.MaxRows.Value).CopyToDataTable
          End If

          'populate the table
          newItem.MasterData = dt

          'add item to list
          CacheItemList.Add(newItem)
          ' A failed open or fill never reaches the Add above, so errors are not cached; each
          ' catch hands its exception to Finalise in its own slot.
          newItem.Finalise(errMessage, startDate, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlException
          newItem.Finalise(errMessage, startDate, Nothing, Nothing, sqlEx, False)

        Catch ex As Exception
          newItem.Finalise(errMessage, startDate, Nothing, ex, Nothing, False)

        Finally
          ' Runs whether the load succeeded or failed, so the connection and adapter are always
          ' released.
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          adapter.Dispose()
        End Try

        'return if error
        If Not newItem.Success Then
          Return newItem
        End If

      End If

      ' Fires for cache hits too, since IsMaxRows is kept on the stored entry.
      If newItem.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(newItem)
      End If

      Return newItem
    Finally
      ' Runs on every exit, including cache hits and the early error return, though the show call
      ' happens only on the load path.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Default property, so api(id) works; true only for exactly one entry with the ID, so none, or
  ''' two created in the same tick, give False.
  ''' </summary>
  Public Default ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

End Class

End Namespace
