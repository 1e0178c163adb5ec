' Loads the invalid SQL user list through a stored procedure and keeps it in memory as CacheItem
' entries. Get first drops expired entries, then returns the entry with the latest expiry if one
' remains. Otherwise it reads the procedure's timeout, expiry minutes and row limit, fills a
' DataTable, caps it at MaxRows and adds the new entry to CacheItemList. Failures are recorded on
' the returned item through Finalise rather than thrown.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SQLUser_Invalid
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SQLUser_Invalid"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get]() As CacheItem

    Dim cache As New CacheItem With {.ProcName = "usp_Permissions_GetSQLUser_Invalid", .RootName = "SQLUser_Invalid", .RootDisplayName = "SQLUser_Invalid"}
    Dim currentUser As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try
      'remove expired items from cache
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
      Next

      'get current cache item
      For Each item In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
        cache = item
        Exit For
      Next

      'is cache empty?
      If cache.MasterData Is Nothing Then

        'proceed to load the cache
        cache.CacheItemID = Date.Now.Ticks
        cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_Invalid)
        cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_Invalid)
        cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetSQLUser_Invalid)

        'connect to the database, execute the proc and fill the DataTable
        Dim conn As New Connection
        Dim proc As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim sqlStartTime = Date.Now.Ticks

        cache.Parameters = cache.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
          proc = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cache.QueryTimeout, .CommandText = cache.ProcName}
          proc.Parameters.AddRange(cache.SQLParameters.ToArray)
          da.SelectCommand = proc

          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          'truncate number of rows if required
          Dim recordCount = dt.Rows.Count
          ' For example, MaxRows 500 with 620 rows returned sets IsMaxRows and keeps the first 500
          ' rows.
          If cache.MaxRows < recordCount Then
            cache.IsMaxRows = True
            dt = (From row In dt.AsEnumerable Take cache.MaxRows).CopyToDataTable
          End If

          cache.MasterData = dt

          'add to the cache
          CacheItemList.Add(cache)

          cache.Finalise(currentUser, sqlStartTime)

        Catch sqlex As SqlException
          cache.Finalise(currentUser, sqlStartTime,,, sqlex)
        Catch ex As Exception
          cache.Finalise(currentUser, sqlStartTime,, ex)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          da.Dispose()
        End Try

        'if the data could not be loaded then bail with current cache item
        If cache.Success = False Then Return cache

      End If

      'trigger max reached handling if required
      If cache.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cache)

      'return success
      Return cache

    Finally
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

Public Class CacheExpiry

End Class
End Namespace
