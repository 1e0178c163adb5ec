' Reads pick lists through a stored procedure, keeping the results in an in-memory cache keyed by
' pick list ID, and saves pick lists through a second stored procedure. Get first drops expired
' entries and looks for the newest entry with a matching ID. Only on a miss does it open a
' connection, fill a DataTable, trim it to the configured row limit and add it to the cache. Save
' sends the fields as parameters, reads the pick list ID back from an output parameter, and then
' empties this cache and related caches through CacheExpiry, whether or not the save succeeded.
' Both methods update APSV.LastActivityDateTime and wrap the database work in hourglass callbacks.
' Exceptions raised during database work are caught and handed to Finalise on the returned object
' rather than rethrown here.
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.BusinessLogic
Imports GALROREN.Common.Helpers

Namespace Silos.PickList

  Public Class API

    #Region "Variables"

    ''' <summary>
    ''' Used for every connection opened by Get and Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by all Get calls on this instance, and emptied from outside by CacheExpiry, which is
    ''' why it is Friend. BlockingCollection allows concurrent Add and TryTake.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PickList"

    #End Region

    #Region "Category: Constructors, indexers, properties and destructors"

    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry carries this CacheItemID. IDs come from
    ''' Date.Now.Ticks when an entry is fetched, so a stale ID simply returns False after expiry or
    ''' a cache clear.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get

        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1

      End Get
    End Property

    #End Region

    #Region "Category: Data Getters"

    ''' <summary>
    ''' Returns either a cached entry or a freshly fetched one. The caller checks Success on a
    ''' fetched item, because a failed fetch is returned rather than thrown.
    ''' </summary>
    Public Function [Get](Optional PickListID? As Integer = Nothing) As CacheItem

      ' The default item has no MasterData. If no cached entry matches, the fetch path below runs
      ' with this item and the requested ID.
      Dim cacheItem As New CacheItem(PickListID) With {.ProcName = "usp_GetPickList", .RootName = "PickList", .RootDisplayName = "PickList"}
      Dim errorMessage As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try

        'Flush expired items
        With CacheItemList
          ' Each TryTake removes one item and the re-Add appends it again, so looping over the
          ' original Count visits every item once. For example, 3 items with one expired gives 3
          ' takes, 2 re-adds and a final Count of 2.
          For i As Integer = 1 To .Count
            Dim item As CacheItem = Nothing
            If .TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then .Add(item)
          Next
        End With
        ' Newest expiry first, so the most recently fetched entry for an ID wins. Both branches
        ' match on PickListID alone.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.PickListID, PickListID) Then
              cacheItem = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.PickListID, PickListID) Then
              cacheItem = item
              Exit For
            End If
          End If
        Next

        'If cache is empty for this parameter combination
        If cacheItem.MasterData Is Nothing Then

          'Initialise
          cacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row limit are looked up per procedure from the data layer
          ' settings.
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickList)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickList)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickList)

          'Fetch
          Dim accessLayer As New Connection
          Dim sqlCommand As SqlClient.SqlCommand
          Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
          Dim dataTable As New DataTable
          Dim dataCount As Integer
          ' Holds the start time in ticks, not milliseconds, and is handed to Finalise as-is.
          Dim executionTimeMs As Long = Date.Now.Ticks
          ' SQLParameters builds new SqlParameter objects on each read. The list stored here and
          ' the list added to the command at the next use are therefore separate instances, and a
          ' SqlParameter can belong to only one command's collection.
          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception carrying ConnectionError, so it reaches the
            ' general catch and is recorded by Finalise.
            If Not accessLayer.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(accessLayer.ConnectionError)
            sqlCommand = New SqlClient.SqlCommand With {.Connection = accessLayer.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = sqlCommand
            ' BeginLoadData and EndLoadData suspend notifications, index maintenance and
            ' constraints while Fill loads the rows.
            dataTable.BeginLoadData()
            sqlDataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            dataCount = dataTable.Rows.Count
            ' If MaxRows is 500 and 620 rows come back, IsMaxRows is set and only the first 500
            ' rows are kept and cached.
            If dataCount > cacheItem.MaxRows Then

              cacheItem.IsMaxRows = True
              dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable

            End If
            cacheItem.MasterData = dataTable
            ' Only successful fetches reach the cache. The item is added before Finalise, so it is
            ' visible to other callers at that point.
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
          ' A failed fetch returns here, so the max-rows handler is skipped and nothing is cached.
          If Not cacheItem.Success Then Return cacheItem
        End If

        ' Runs for cache hits as well as fresh fetches, so the handler fires every time a
        ' truncated result is returned.
        If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

        Return cacheItem

      Finally

        ' Runs on every return path. On a cache hit the show callback never ran, so hide is
        ' invoked without a matching show.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    #End Region

    #Region "Category: Data Setters"

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the pick list ID written back by the procedure.
    ''' Nullable arguments are passed to the parameter helper as given.
    ''' </summary>
    Public Function Save(ByVal PickListID? As Integer, ByVal FromLocationID? As Integer, ByVal ToLocationID? As Integer, ByVal FromStockLocationID? As Integer, ByVal Notes As String, ByVal ToStockLocationID? As Integer, ByVal VehicleReg As String) As GALROREN.Common.DAL.Framework.ProcResult

      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim errorMessage As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Dim procResult As Framework.ProcResult

      Try

        ' InputOutput lets the procedure write the pick list ID back into this parameter, which is
        ' read after execution.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.InputOutput, PickListID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, ToLocationID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("FromStockLocationID", SqlDbType.Int, ParameterDirection.Input, FromStockLocationID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ToStockLocationID", SqlDbType.Int, ParameterDirection.Input, ToStockLocationID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("VehicleReg", SqlDbType.VarChar, ParameterDirection.Input, VehicleReg))
        procResult = New ProcResult With {.ProcName = "usp_SavePickList", .RootName = "PickList", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

        APSV.ShowDALHourGlass?.Invoke()

        'Save
        Dim accessLayer As New Connection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim executionTimeMs As Long = Date.Now.Ticks

        Try

          If Not accessLayer.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(accessLayer.ConnectionError)
          sqlCommand = New SqlClient.SqlCommand With {.Connection = accessLayer.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SavePickList), .CommandText = procResult.ProcName}
          sqlCommand.Parameters.AddRange(parameters.ToArray)
          sqlCommand.ExecuteNonQuery()
          ' A DBNull output is turned into an exception, so the result is finalised as a failure
          ' instead of carrying a null ID.
          If sqlCommand.Parameters("@PickListID").Value Is DBNull.Value Then Throw New Exception("No value was returned for PickListID")
          procResult.ReturnValue = DirectCast(sqlCommand.Parameters("@PickListID").Value, Integer?)
          procResult.Finalise(errorMessage, executionTimeMs, Nothing, Nothing, Nothing, False)

        Catch sqlex As SqlClient.SqlException

          procResult.Finalise(errorMessage, executionTimeMs, Nothing, Nothing, sqlex, False)

        Catch ex As Exception

          procResult.Finalise(errorMessage, executionTimeMs, Nothing, ex, Nothing, False)

        Finally

          ' Runs after success and after failure alike, so every cache tied to pick lists is
          ' emptied after any save attempt, before the connection closes.
          CacheExpiry.ExpireSaveRelatedCache()
          If accessLayer IsNot Nothing Then accessLayer.CloseConn()
          accessLayer.Dispose()

        End Try

        Return procResult

      Finally

        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    #End Region

  End Class

End Namespace
