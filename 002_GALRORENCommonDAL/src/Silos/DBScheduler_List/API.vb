Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBScheduler_List
  ''' <summary>
  ''' Caches the result of usp_System_GetDBScheduler_List in memory. Get runs the procedure only
  ''' when no cached set is held.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Returns whether a cached set of records for the parameter-less Get() overload or for the
    ''' supplied parameter exists.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item carries this ID. IDs are the Ticks at creation
        ' time, counted in units of 100 ns.
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property
    ' The CacheItemList stores a list of cached sets of records keyed by their CacheItemID.
    ' If the Get() is parameter-less there will be just one such set but if parameters
    ' are supplied, Get() can be called multiple times with different parameter values which will
    ' result in different CacheItems being added to the list. Once a query for a particular 
    ' parameter value is run it's CacheItem will exist in memory so the query is not run again.
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBScheduler_List"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
      Dim currentItem As New CacheItem
      currentItem.ProcName = "usp_System_GetDBScheduler_List"
      currentItem.RootName = "DBScheduler_List"
      currentItem.RootDisplayName = "DBScheduler_List"

      Dim DataAccessLayerErrorMessage As String = Nothing

      ' Recorded on every call, cache hits included.
      APSV.LastActivityDateTime = Date.Now

      Try
        ' Tidy up expired items which may exist in the CacheItemList
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
        Next

        ' Look for a cache item with the matching parameters 
        Dim orderedCacheItemList = (From item In CacheItemList Order By item.ExpiryDateTime Descending)
        ' With no parameters any cached set matches, so the loop takes the first one. With an
        ' empty list, currentItem stays the new, empty item.
        For Each currentItem In orderedCacheItemList
          ' If the pair of parameters match then this is the one we want!
          ' This will run even in parameter-less overload because in that case
          ' the parameters are null.
          Exit For
        Next

        ' Only a new item has no MasterData, so the procedure runs only on a cache miss.
        Select Case currentItem.MasterData Is Nothing
          Case True
            ' Create a new cache Item tied to the supplied parameter
            currentItem.CacheItemID = Date.Now.Ticks
            ' All three settings are read with the same identifier.
            currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)
            currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)
            currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)

            ' Execute stored procedure with no parameters
            Dim conn As New Connection
            Dim sqlDA As New SqlDataAdapter
            Dim dt As New DataTable
            Dim startTicks As Long = Date.Now.Ticks

            currentItem.Parameters = currentItem.SQLParameters
            Try
              APSV.ShowDALHourGlass?.Invoke()
              If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                Throw New Exception(conn.ConnectionError)
              End If

              Dim sqlCom As New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = currentItem.QueryTimeout,
                .CommandText = currentItem.ProcName
              }

              sqlCom.Parameters.AddRange(currentItem.SQLParameters.ToArray)
              sqlDA.SelectCommand = sqlCom

              ' BeginLoadData suspends notifications, index upkeep and constraints during Fill,
              ' and EndLoadData restores them.
              dt.BeginLoadData()
              sqlDA.Fill(dt)
              dt.EndLoadData()

              ' If a max row has been configured and we've retrieved more rows than the configured
              ' value then take appropriate action
              Dim recCount As Integer = dt.Rows.Count
              ' Example: MaxRows 500 with 750 rows fetched keeps the first 500 and sets IsMaxRows.
              ' A MaxRows of 0 or less gives an empty Take, and CopyToDataTable throws on an empty
              ' sequence, which the Catch records as a failure.
              If recCount > currentItem.MaxRows Then
                currentItem.IsMaxRows = True
                dt = (From row In dt Take currentItem.MaxRows).CopyToDataTable()
              End If

              currentItem.MasterData = dt

              ' Reached only after a complete load, so a failed query never enters the cache.
              CacheItemList.Add(currentItem)

              ' Finalise takes a general exception as its fourth argument and a SqlException as
              ' its fifth.
              currentItem.Finalise(DataAccessLayerErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
              currentItem.Finalise(DataAccessLayerErrorMessage, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
              currentItem.Finalise(DataAccessLayerErrorMessage, startTicks, Nothing, ex, Nothing, False)
            Finally
              conn?.CloseConn()
              conn.Dispose()
              sqlDA.Dispose()
            End Try

            ' A failed item goes back at once and skips the max-rows handler.
            If Not currentItem.Success Then
              Return currentItem
            End If
        End Select

        ' Fires on cache hits too, so every Get of a truncated set reports it.
        If currentItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(currentItem)
        End If

        Return currentItem
      Finally
        ' Runs even on cache hits, where ShowDALHourGlass was never called.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function


  End Class
End Namespace
