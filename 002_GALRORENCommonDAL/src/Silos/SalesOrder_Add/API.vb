' Loads SalesOrder_Add data through the usp_GetSalesOrder_Add stored procedure and keeps the
' results in an in-memory cache owned by each API instance. Get first purges expired entries, then
' reuses a cached entry whose SalesOrderID matches. Only on a miss does it query the database,
' trim the table to the configured row limit and add the new entry to CacheItemList. The APSV
' hourglass and max-rows callbacks are raised around this work.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrder_Add

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' True only when exactly one cached entry has this ID, so a missing ID and a duplicated ID
    ''' both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder_Add"

    Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

      Dim item = New CacheItem(SalesOrderID) With {.ProcName = "usp_GetSalesOrder_Add", .RootName = "SalesOrder_Add", .RootDisplayName = "SalesOrder_Add"}
      Dim currentUsername As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try

        'remove any expired items
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          ' The loop runs Count times, as read when it starts; each taken entry goes back only if
          ' it expires after now, so expired entries are dropped.
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next

        'fetch a non-expired item in the cache where the params match
        For Each existingItem In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
          ' Entries are tried from the latest expiry down, and the first whose SalesOrderID
          ' matches exactly replaces the new item.
          If existingItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(existingItem.SalesOrderID, SalesOrderID) Then
              item = existingItem
              Exit For
            End If
          Else
            If (GeneralHelpers.ExactMatch(existingItem.SalesOrderID, SalesOrderID)) Then
              item = existingItem
              Exit For
            End If
          End If
        Next

        ' Entries added below always carry MasterData, so this branch handles the fresh item built
        ' above, meaning a cache miss.
        If item.MasterData Is Nothing Then

          ' This tick-based ID is the key that CacheExists searches for.
          item.CacheItemID = Date.Now.Ticks

          item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_Add)
          item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_Add)
          item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_Add)

          Dim conn As New Connection
          Dim dataAdapter As New SqlDataAdapter
          Dim dTable As New DataTable
          Dim procStart As Long = Date.Now.Ticks
          item.Parameters = item.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()
            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If
            Dim selectCmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
            selectCmd.Parameters.AddRange(item.SQLParameters.ToArray)
            dataAdapter.SelectCommand = selectCmd

            dTable.BeginLoadData()
            dataAdapter.Fill(dTable)
            dTable.EndLoadData()

            Dim rowCount As Integer = dTable.Rows.Count
            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
            ' 500 rows are kept. If MaxRows were 0, Take yields no rows and CopyToDataTable
            ' throws, which the general handler below records.
            If rowCount > item.MaxRows Then
              item.IsMaxRows = True
              'trim the data to only retain the top X rows
              dTable = dTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
            End If
            item.MasterData = dTable
            ' Reached only after a successful fill, so failed queries are never cached.
            CacheItemList.Add(item)
            item.Finalise(currentUsername, procStart, Nothing, Nothing, Nothing, False)
          Catch sqlex As SqlException
            item.Finalise(currentUsername, procStart, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            item.Finalise(currentUsername, procStart, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            dataAdapter.Dispose()
          End Try

          ' Failed loads return here and skip the max-rows callback.
          If item.Success = False Then
            Return item
          End If

        End If

        ' Also fires on cache hits whose stored table was trimmed earlier.
        If item.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(item)
        End If

        Return item
      Finally
        ' Runs on every exit, including the early return for failed loads.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

End Namespace
