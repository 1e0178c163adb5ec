Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.Asset

  Public Class API
    ' Reference to the db connection
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ' Cache properties for this silo
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset"

    ' Determine if the specified cache exists
    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this id; no match and duplicate ids both give
        ' False.
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ' Instantiate the procedure silo
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Gets the Asset master data
    ''' </summary>
    ''' <param name="AssetID">Used to identify the AssetID</param>
    ''' <returns>Returns the CacheItem. CacheItem.Success will not be false if 
    ''' the proc ran successfully</returns>
    Public Function [Get](Optional AssetID As Integer? = Nothing) As CacheItem

      Dim ret As CacheItem
      ' A new item has no MasterData, so it goes to the database unless the cache scan below
      ' replaces it with a cached item.
      Dim result As New CacheItem(AssetID)
      result.ProcName = "usp_GetAsset"
      result.RootName = "Asset"
      result.RootDisplayName = "Asset"
      Dim RootDataTableName As String = Nothing
      ' Updated on every call, including cache hits and failed loads.
      APSV.LastActivityDateTime = Date.Now
      Try

        ' Remove all cache items which are expired
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        ' Get the cache item for these parameters if it exists
        For Each item As CacheItem In From cacheEntry As CacheItem In CacheItemList Order By cacheEntry.ExpiryDateTime Descending
          ' Items are visited latest expiry first, so when several match the request, the newest
          ' one is returned.
          If item.IsMaxRows Then
            ' if maxrows for this record return the cache item only if it matches the parameter request. The
            ' warning will ask if they would like to run the query with all the rows
            If GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
              result = item
              Exit For
            End If
          Else
            ' If previously not max then simply bring back the data as no duplication done
            If GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
              result = item
              Exit For
            End If
          End If
        Next

        ' Get the master data from the database if it was not found in the cache
        If result.MasterData Is Nothing Then

          'get a cache item reference
          result.CacheItemID = DateTime.Now.Ticks

          ' Establish the execution parameters
          result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset)
          ' The same key sets the timeout, expiry and row limit, so all three stay in step for
          ' this procedure.
          result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset)
          result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset)

          ' Execute the query
          Dim connection As New Connection()
          Dim cmd As SqlCommand
          Dim dataAdapter As New SqlDataAdapter()
          Dim ds As New DataTable
          Dim start As Long = DateTime.Now.Ticks
          result.Parameters = result.SQLParameters
          Try

            ' Open the connection
            APSV.ShowDALHourGlass?.Invoke()
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(connection.ConnectionError)
            End If

            ' Instantiate the command
            cmd = New SqlCommand() With
              {
                .Connection = connection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = result.QueryTimeout,
                .CommandText = result.ProcName
              }

            ' Load the parameters
            cmd.Parameters.AddRange(result.SQLParameters.ToArray)
            dataAdapter.SelectCommand = cmd
            ds.BeginLoadData()
            dataAdapter.Fill(ds)
            ds.EndLoadData()

            ' Test for maxrows
            Dim rowCount As Integer = ds.Rows.Count
            ' Only a count strictly above the limit is flagged. With MaxRows 500, 500 rows are
            ' kept whole, while 501 rows are cut to the first 500 with IsMaxRows set. If MaxRows
            ' is 0 and rows come back, CopyToDataTable has no rows to copy, throws, and the
            ' general catch records the error.
            If rowCount > result.MaxRows Then
              result.IsMaxRows = True
              ds = ds.AsEnumerable().Take(result.MaxRows).CopyToDataTable
            End If

            ' estbablish the result table and add it
            result.MasterData = ds
            ' Only a fully loaded table reaches the cache; any exception above skips this Add, so
            ' failed loads are not cached.
            CacheItemList.Add(result)

            ' Set the cache expiration datetime
            result.Finalise(RootDataTableName, start)

          Catch ex As SqlException
            result.Finalise(RootDataTableName, start, , , ex)
          Catch ex As Exception
            result.Finalise(RootDataTableName, start, , ex)
          Finally
            ' Runs on success and failure alike, so the connection is never left open after a
            ' load.
            connection.CloseConn()
            connection.Dispose()
            dataAdapter.Dispose()
          End Try

          ' Exit now if we are in error
          If Not result.Success Then
            ' Leaving here skips the max-rows handler; the outer Finally still hides the
            ' hourglass.
            Return result
          End If

        End If

        ' Are we in a max row situation caused by this cacheitem?
        If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

        ' show the caller the result
        ret = result
      Finally
        ' The hourglass is only shown on a cache miss, but this hide always runs, including on
        ' cache hits.
        APSV.HideDALHourGlass?.Invoke()
      End Try
      Return ret
    End Function

    ''' <summary>
    ''' Saves the Asset master data
    ''' </summary>
    ''' <param name="AssetID">Used to identify the AssetID</param>
    ''' <returns></returns>
    Public Function Save(
    ByVal AssetID As Integer?,
    ByVal AssetModelID As Integer?,
    ByVal ManufactureYear As Integer?,
    ByVal ModuleSerialNo As String,
    ByVal ManufacturerSerialNo As String,
    ByVal ManufacturerID As Integer?,
    ByVal BadgeClientID As Integer?,
    ByVal LabelClientID As Integer?
  ) As ProcResult

      Dim ret As ProcResult
      Dim prams As New List(Of SqlParameter)
      Dim result As ProcResult
      Dim RootDataTableName As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try

        ' Save the parameters and create the result object
        prams.Add(Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.InputOutput, AssetID))
        prams.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
        prams.Add(Helpers.ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear))
        prams.Add(Helpers.ParameterHelper.CreateParameter("ModuleSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ModuleSerialNo))
        prams.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerSerialNo", SqlDbType.VarChar, ParameterDirection.Input, ManufacturerSerialNo))
        prams.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
        prams.Add(Helpers.ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID))
        prams.Add(Helpers.ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID))
        result = New ProcResult() With {.ProcName = "usp_SaveAsset", .RootName = "Asset", .Parameters = prams, .ProcType = ProcType.SAVE}

        ' Execute the query
        APSV.ShowDALHourGlass?.Invoke()
        Dim connection As New Connection()
        Dim cmd As SqlCommand
        Dim start As Long = DateTime.Now.Ticks
        Try

          ' Open the connection
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If

          ' Instantiate the command
          cmd = New SqlCommand() With
            {
              .Connection = connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAsset),
              .CommandText = result.ProcName
            }

          ' Load the parameters
          cmd.Parameters.AddRange(prams.ToArray)
          cmd.ExecuteNonQuery()

          ' Passback primary key values if this is an insert and store newly genearated identity
          If cmd.Parameters.Item("@AssetID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for AssetID")
          Else
            ' The boxed Int output value unboxes into Integer?; the caller reads the key from
            ' ReturnValue.
            result.ReturnValue = DirectCast(cmd.Parameters.Item("@AssetID").Value, Integer?)
          End If

          ' Finalise if no errors
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16158)
          result.Finalise(RootDataTableName, start)

        Catch ex As SqlException
          result.Finalise(RootDataTableName, start, , , ex)
        Catch ex As Exception
          result.Finalise(RootDataTableName, start, , ex)
        Finally
          ' In Finally, so related caches are expired even when the save failed or the connection
          ' never opened.
          CacheExpiry.ExpireSaveRelatedCache()
          connection.CloseConn()
          connection.Dispose()
        End Try
        ret = result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
      Return ret
    End Function

    ''' <summary>
    ''' Deletes the Asset master data
    ''' </summary>
    ''' <param name="AssetID">Used to identify the AssetID</param>
    ''' <returns></returns>
    Public Function Delete(ByVal AssetID As Integer?
  ) As ProcResult

      Dim ret As ProcResult
      Dim prams As New List(Of SqlParameter)
      Dim result As ProcResult
      Dim RootDataTableName As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try

        ' Save the parameters and create the result object
        prams.Add(Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
        result = New ProcResult() With {.ProcName = "usp_DeleteAsset", .RootName = "Asset", .Parameters = prams, .ProcType = ProcType.DELETE}

        ' Execute the query
        APSV.ShowDALHourGlass?.Invoke()
        Dim connection As New Connection()
        Dim cmd As SqlCommand
        Dim start As Long = DateTime.Now.Ticks
        Try

          ' Open the connection
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If

          ' Instantiate the command
          cmd = New SqlCommand() With
            {
              .Connection = connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAsset),
              .CommandText = result.ProcName
            }

          ' Load the parameters
          cmd.Parameters.AddRange(prams.ToArray)
          cmd.ExecuteNonQuery()

          ' Finalise if no errors
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16152)
          result.Finalise(RootDataTableName, start)

        Catch ex As SqlException
          result.Finalise(RootDataTableName, start, , , ex)
        Catch ex As Exception
          result.Finalise(RootDataTableName, start, , ex)
        Finally
          ' Runs whether or not the delete succeeded, so related cached data is dropped in every
          ' case.
          CacheExpiry.ExpireDeleteRelatedCache()
          connection.CloseConn()
          connection.Dispose()
        End Try
        ret = result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
      Return ret
    End Function

  End Class

End Namespace
