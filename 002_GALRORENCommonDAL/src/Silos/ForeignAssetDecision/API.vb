' Loads the unfiltered result of one stored procedure and keeps it in an in-memory cache owned by
' the API instance. Each Get first drops expired items, then reuses the cached item with the
' latest expiry. Only when none is left does it open a connection, fill a table, cut the table to
' the configured row limit and cache it. Query failures are recorded on the returned item through
' Finalise and are not thrown, and the callback that hides the hour-glass runs on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ForeignAssetDecision
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
  Friend Property CacheName As String = "ForeignAssetDecision"

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item carries this ID, so no match and duplicate IDs both
      ' give false.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get]() As CacheItem

    Dim currentItem As New CacheItem()
    currentItem.ProcName = "usp_GetForeignAssetDecision"
    currentItem.RootName = "ForeignAssetDecision"
    currentItem.RootDisplayName = "ForeignAssetDecision"
    Dim s_debug As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now

    Try
      'Clear the expired cachedItems.
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' Each item is taken once and put back only if its expiry is still in the future; the loop
        ' count is fixed before the loop starts, so items that are put back are not visited again.
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
      Next

      'See if we already have this in cache.
      '  Specific parameters cached items will always be selected before all cached items.
      ' NOTE: Most recent cached item is selected first.
      For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
        ' There are no parameters to match, so the first item in descending expiry order, the one
        ' with the latest expiry, is always reused.
        currentItem = item
        Exit For
      Next

      'Not in cache, so get it.
      If currentItem.MasterData Is Nothing Then

        ' The ticks of the current time become the item's ID, which CacheExists looks up.
        currentItem.CacheItemID = DateTime.Now.Ticks
        currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetForeignAssetDecision)
        currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetForeignAssetDecision)
        currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetForeignAssetDecision)

#Region "Proc call"
        Dim cn As New Connection
        Dim sqlDaData As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim s_start As Long = DateTime.Now.Ticks

        currentItem.Parameters = currentItem.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          'Connection OK - Fill DataTable
          sqlDaData = New SqlClient.SqlCommand With {
            .Connection = cn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = currentItem.QueryTimeout,
            .CommandText = currentItem.ProcName
          }
          sqlDaData.Parameters.AddRange(currentItem.SQLParameters.ToArray())
          da.SelectCommand = sqlDaData
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' For example, with MaxRows 500 and 620 rows returned, the flag is set and only the
          ' first 500 rows are copied into a new table.
          If dt.Rows.Count > currentItem.MaxRows Then
            'Set flag to say rows have been truncated.
            currentItem.IsMaxRows = True
            dt = dt.AsEnumerable().Take(currentItem.MaxRows).CopyToDataTable()
          End If

          currentItem.MasterData = dt '  NOTE: currentItem is by REFERENCE, dt will be assigned to item in CacheItem by magic of by ref.
          ' Only a successful fill reaches this line, so a failed query is never cached.
          CacheItemList.Add(currentItem)

          currentItem.Finalise(s_debug, s_start)

        Catch ex_sql As SqlClient.SqlException

          currentItem.Finalise(s_debug, s_start, Nothing, Nothing, ex_sql)

        Catch ex As Exception

          currentItem.Finalise(s_debug, s_start, Nothing, ex)

        Finally
          If Not cn Is Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()
          da.Dispose()
        End Try
#End Region

        'Cant get and error has occurred?
        If Not currentItem.Success Then
          Return currentItem
        End If

      End If

      If (currentItem.IsMaxRows) Then
        APSV.HandleDALIsMaxRows?.Invoke(currentItem)
      End If

      Return currentItem

    Finally

      APSV.HideDALHourGlass?.Invoke()

    End Try

  End Function

End Class
End Namespace
