' Serves SmartMeterGroup rows from an in-memory cache and queries the database through a stored
' procedure only when no unexpired entry exists. Get prunes expired CacheItem entries and takes
' the one with the latest expiry. On a miss it loads a DataTable using the procedure's configured
' timeout, cache lifetime and row limit, truncates it to MaxRows and adds it to CacheItemList.
' Errors are captured on the returned item by Finalise, and an oversized result is passed to
' HandleDALIsMaxRows.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SmartMeterGroup
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SmartMeterGroup"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Counts matches rather than testing for any, so two entries with the same id yield False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get]() As CacheItem

    Dim cache As New CacheItem With {.ProcName = "usp_GetSmartMeterGroup", .RootName = "SmartMeterGroup", .RootDisplayName = "SmartMeterGroup"}
    Dim currentUser As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try
      'remove expired items from cache
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' TryTake removes one item per pass; only items whose expiry is still ahead are added
        ' back, so expired entries leave the collection.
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
        ' Timeout, expiry minutes and row cap all come from per-procedure settings for
        ' usp_GetSmartMeterGroup.
        cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSmartMeterGroup)
        cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSmartMeterGroup)
        cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSmartMeterGroup)

        'connect to the database, execute the proc and fill the DataTable
        Dim conn As New Connection
        Dim proc As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim sqlStartTime = Date.Now.Ticks

        ' SQLParameters yields an empty list, so the procedure is called without parameters.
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
          ' With MaxRows 200 and 250 rows read, the table is replaced by its first 200 rows and
          ' IsMaxRows is set.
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
          ' Connection and adapter are released whether the load succeeded or failed.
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
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

Public Class CacheExpiry

End Class
End Namespace
