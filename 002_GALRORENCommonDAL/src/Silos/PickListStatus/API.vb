' Reads the pick list status data through a parameterless stored procedure, keeping the result in
' an in-memory cache. Get drops expired entries and then reuses the entry with the latest expiry,
' whatever it holds. Only when no entry remains does it open a connection, fill a DataTable, trim
' it to the row limit and add it to the cache. Failures are caught and recorded through Finalise
' on the returned item instead of being rethrown.
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.BusinessLogic
Imports GALROREN.Common.Helpers

Namespace Silos.PickListStatus

  Public Class API

    #Region "Variables"

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds the cached status results for this instance. No cache-expiry routine shown here
    ''' empties it, so entries leave only through the expiry flush in Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PickListStatus"

    #End Region

    #Region "Category: Constructors, indexers, properties and destructors"

    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry has this CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get

        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

      End Get
    End Property

    #End Region

    #Region "Category: Data Getters"

    ''' <summary>
    ''' Takes no arguments, so any cached entry answers the call, and one fetch serves all callers
    ''' until it expires.
    ''' </summary>
    Public Function [Get]() As CacheItem

      Dim cacheItem As New CacheItem With {.ProcName = "usp_GetPickListStatus", .RootName = "PickListStatus", .RootDisplayName = "PickListStatus"}
      Dim errorMessage As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try

        'Flush expired items
        With CacheItemList
          ' Takes each item once by the original Count and re-adds only unexpired items. For
          ' example, 2 items with both expired leaves an empty cache, which forces a fetch.
          For i As Integer = 1 To .Count
            Dim item As CacheItem = Nothing
            If .TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then .Add(item)
          Next
        End With
        ' Picks the first entry by latest expiry with no key check, because the procedure has no
        ' parameters to match on.
        For Each currentCacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          cacheItem = currentCacheItem
          Exit For
        Next

        'If cache is empty for this parameter combination
        If cacheItem.MasterData Is Nothing Then

          'Initialise
          cacheItem.CacheItemID = Date.Now.Ticks
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickListStatus)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickListStatus)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickListStatus)

          'Fetch
          Dim accessLayer As New Connection
          Dim sqlCommand As SqlClient.SqlCommand
          Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
          Dim dataTable As New DataTable
          Dim dataCount As Integer
          Dim executionTimeMs As Long = Date.Now.Ticks
          ' SQLParameters is an empty list here, so the command runs with no parameters.
          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()
            If Not accessLayer.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(accessLayer.ConnectionError)
            sqlCommand = New SqlClient.SqlCommand With {.Connection = accessLayer.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = sqlCommand
            dataTable.BeginLoadData()
            sqlDataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            dataCount = dataTable.Rows.Count
            ' With MaxRows 100 and 150 status rows returned, IsMaxRows is set and only the first
            ' 100 rows are cached.
            If dataCount > cacheItem.MaxRows Then

              cacheItem.IsMaxRows = True
              dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable

            End If
            cacheItem.MasterData = dataTable
            ' Added only after a successful fill, so failures never enter the cache.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(errorMessage, executionTimeMs, Nothing, Nothing, Nothing, False)

          Catch sqlex As SqlClient.SqlException

            cacheItem.Finalise(errorMessage, executionTimeMs, Nothing, Nothing, sqlex, False)

          Catch ex As Exception

            cacheItem.Finalise(errorMessage, executionTimeMs, Nothing, ex, Nothing, False)

          Finally

            If accessLayer IsNot Nothing Then accessLayer.CloseConn()
            accessLayer.Dispose()
            sqlDataAdapter.Dispose()

          End Try
          ' A failed fetch returns here without invoking the max-rows handler.
          If Not cacheItem.Success Then Return cacheItem
        End If

        If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

        Return cacheItem

      Finally

        ' Runs on every exit, including cache hits where no show callback ran.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    #End Region

  End Class

End Namespace
