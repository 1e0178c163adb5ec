' Provides read, save and delete access to failure categories through stored procedures, keeping
' read results in an in-memory cache per API instance. Get first drops expired cache entries, then
' reuses a matching cached result; only if none matches does it run the query, trim the rows to
' the configured maximum and cache the result. Save and Delete run their procedures, then expire
' related caches whether or not the call succeeded. Every method stamps LastActivityDateTime and
' reports errors through Finalise on the returned result instead of throwing. Every method also
' calls the hide-hourglass callback on exit.
Namespace Silos.FailureCategory
Public Class API

  ''' <summary>
  ''' Shared by all Get calls on this instance; the blocking collection allows items to be taken and
  ''' re-added while other threads read it.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "FailureCategory"
  ''' <summary>
  ''' Supplies server, database, user name and password each time Get, Save or Delete opens its own
  ''' connection.
  ''' </summary>
  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

  Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

    
    ''' <summary>
    ''' Determines whether specified cache item exists in CacheItemList
    ''' </summary>
    ''' <param name="id">The cacheitemid of the cache we want to know about</param>
    ''' <value>True if cache item is in CacheItemList; False otherwise</value>
    ''' <returns>True if cache item is in CacheItemList; False otherwise</returns>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Counts matches on CacheItemID, so the result is False both when no item has the id
            ' and when two or more do.
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property



  ''' <summary>
  ''' Returns a cached or freshly queried result; on failure the returned item carries the error
  ''' from Finalise rather than an exception.
  ''' </summary>
  Public Function [Get](Optional ByVal FailureCategoryID As Integer? = Nothing) As CacheItem

    Dim returnValue As New CacheItem(FailureCategoryID)
    returnValue.ProcName = "usp_GetFailureCategory"
    returnValue.RootName = "FailureCategory"
    returnValue.RootDisplayName = "FailureCategory"

    Dim stackTrace As String = Nothing

    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try


      'clear out any expired caches
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        ' Runs once per item counted at the start: each item is taken out and only put back if its
        ' expiry is still in the future, so with 3 items of which 1 has expired, 2 remain.
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      'and see if there's a relevant cache object - if so use it
      For Each cachedItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending Select item)
        ' Items are scanned latest-expiry first, so when several cached items match the requested
        ' id, the one expiring last is reused.
        If cachedItem.IsMaxRows Then
          If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FailureCategoryID, FailureCategoryID) Then
            returnValue = cachedItem
            Exit For
          End If
        Else
          If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FailureCategoryID, FailureCategoryID) Then
            returnValue = cachedItem
            Exit For
          End If
        End If
      Next

      'execute sql only if no valid cache is found
      If returnValue.MasterData Is Nothing Then

        ' A cached item always has MasterData set before it is added, so reaching this point means
        ' no cached item matched and the database must be queried; the tick count becomes the id
        ' checked by CacheExists.
        returnValue.CacheItemID = Date.Now.Ticks
        ' Timeout, cache lifetime and row limit are looked up per procedure from the data layer
        ' rather than fixed here.
        returnValue.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFailureCategory)
        returnValue.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFailureCategory)
        returnValue.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFailureCategory)

        Dim connection As New GALROREN.Common.DAL.Framework.Connection
        Dim command As Microsoft.Data.SqlClient.SqlCommand
        Dim adapter As New Microsoft.Data.SqlClient.SqlDataAdapter
        Dim dt As New Data.DataTable
        Dim startTicks As Long = Date.Now.Ticks

        returnValue.Parameters = returnValue.SQLParameters

        Try
          GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

          ' A failed open is turned into an exception so it is reported through the general catch
          ' below.
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If

          command = New Microsoft.Data.SqlClient.SqlCommand
          command.Connection = connection.Conn
          command.CommandType = CommandType.StoredProcedure
          command.CommandTimeout = returnValue.QueryTimeout
          command.CommandText = returnValue.ProcName
          command.Parameters.AddRange(returnValue.SQLParameters.ToArray)


          adapter.SelectCommand = command
          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          'check max rows returned from proc
          Dim rowsReturned = dt.Rows.Count
          ' Rows beyond MaxRows are dropped and the item is flagged; for example, with MaxRows 500
          ' and 520 rows returned, the first 500 are kept and IsMaxRows becomes True.
          If rowsReturned > returnValue.MaxRows Then
            returnValue.IsMaxRows = True
            dt = dt.AsEnumerable.Take(returnValue.MaxRows).CopyToDataTable
          End If

          ' The item is cached only after a successful fill, so failed queries are never reused
          ' from the cache.
          returnValue.MasterData = dt

          'add to cache
          CacheItemList.Add(returnValue)

          'finalise
          returnValue.Finalise(stackTrace, startTicks)

        Catch sex As Microsoft.Data.SqlClient.SqlException
          ' SQL errors are passed in a different argument position from general errors so Finalise
          ' can tell them apart.
          returnValue.Finalise(stackTrace, startTicks, , , sex)
        Catch ex As Exception
          returnValue.Finalise(stackTrace, startTicks, , ex)
        Finally
          ' Runs on success and failure, so the connection and adapter are released even when the
          ' query throws.
          connection?.CloseConn()
          connection.Dispose()
          adapter.Dispose()
        End Try

        ' Returning early on failure skips the max-rows callback; the outer Finally still runs the
        ' hide-hourglass callback.
        If Not returnValue.Success Then
          Return returnValue
        End If

      End If

      ' Runs for both fresh and cached results, so callers are told about truncated data on every
      ' read.
      If returnValue.IsMaxRows Then
        GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(returnValue)
      End If

      Return returnValue

    Finally
      ' Runs on every exit path from Get, including early returns and unhandled exceptions.
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


  ''' <summary>
  ''' Inserts or updates one failure category and returns the id the procedure sends back in
  ''' ReturnValue.
  ''' </summary>
  Public Function Save(ByVal [FailureCategoryDesc] As String,
                              ByVal [FailureCategoryID] As Integer?,
                              ByVal [FailureCategoryName] As String,
                              ByVal [FailureCode] As String,
                              ByVal [IsActive] As Boolean,
                              ByVal [ServiceItemTypeID] As Integer?,
                              ByVal [IsInvoiceAsMajorRepair] As Boolean,
                              ByVal [IsInvoiceAsPaintRepairBoss] As Boolean,
                              ByVal [IsInvoiceAsPaintRepairCannister] As Boolean) As Framework.ProcResult

    Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
    Dim stackTrace As String = Nothing

    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try

      params.Add(Helpers.ParameterHelper.CreateParameter("FailureCategoryDesc", SqlDbType.VarChar, ParameterDirection.Input, [FailureCategoryDesc]))
      ' Input-output so the procedure can return the id, which matters when a new row is created
      ' from a null id.
      params.Add(Helpers.ParameterHelper.CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.InputOutput, [FailureCategoryID]))
      params.Add(Helpers.ParameterHelper.CreateParameter("FailureCategoryName", SqlDbType.VarChar, ParameterDirection.Input, [FailureCategoryName]))
      params.Add(Helpers.ParameterHelper.CreateParameter("FailureCode", SqlDbType.VarChar, ParameterDirection.Input, [FailureCode]))
      params.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, [IsActive]))
      params.Add(Helpers.ParameterHelper.CreateParameter("ServiceItemTypeID", SqlDbType.Int, ParameterDirection.Input, [ServiceItemTypeID]))
        params.Add(Helpers.ParameterHelper.CreateParameter("IsInvoiceAsMajorRepair", SqlDbType.Bit, ParameterDirection.Input, [IsInvoiceAsMajorRepair]))
        params.Add(Helpers.ParameterHelper.CreateParameter("IsInvoiceAsPaintRepairBoss", SqlDbType.Bit, ParameterDirection.Input, [IsInvoiceAsPaintRepairBoss]))
        params.Add(Helpers.ParameterHelper.CreateParameter("IsInvoiceAsPaintRepairCannister", SqlDbType.Bit, ParameterDirection.Input, [IsInvoiceAsPaintRepairCannister]))


    ' Built after the parameters so the same list is both sent to the database and recorded on the
    ' result.
    Dim returnValue As New Framework.ProcResult With { _
     .ProcName = "usp_SaveFailureCategory", .RootName = "FailureCategory", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE}

        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
        Dim connection As New Framework.Connection
    Dim command As Microsoft.Data.SqlClient.SqlCommand
    Dim startTicks As Long = Date.Now.Ticks

        Try

            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(connection.ConnectionError)
            End If
      command = New Microsoft.Data.SqlClient.SqlCommand
            command.Connection = connection.Conn
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveFailureCategory)
      command.CommandText = returnValue.ProcName
            command.Parameters.AddRange(params.ToArray)
            command.ExecuteNonQuery()

            ' A null output id is treated as a failure and reported through the general catch
            ' rather than returned as an empty value.
            If command.Parameters("@FailureCategoryID").Value Is DBNull.Value Then
        Throw New Exception("No value was returned for FailureCategoryID")
      Else
        returnValue.ReturnValue = DirectCast(command.Parameters("@FailureCategoryID").Value, Integer?)
            End If

            ' Skipped when running as the web application; otherwise records a cache expiry
            ' through DBWebCacheExpiry using the fixed value shown.
            If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17081)

            returnValue.Finalise(stackTrace, startTicks)

        Catch sex As Microsoft.Data.SqlClient.SqlException
            returnValue.Finalise(stackTrace, startTicks, , , sex)
        Catch ex As Exception
            returnValue.Finalise(stackTrace, startTicks, , ex)
        Finally
            ' In Finally, so related caches are expired even when the save failed part way.
            CacheExpiry.ExpireSaveRelatedCache()
            connection?.CloseConn()
            connection.Dispose()
        End Try

        Return returnValue

    Finally
      ' Pairs with the show-hourglass call above and runs however the method exits.
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


  ''' <summary>
  ''' Deletes one failure category by id; no output value is read back, so success depends only on
  ''' the procedure not raising an error.
  ''' </summary>
  Public Function Delete(ByVal FailureCategoryID As Integer?) As Framework.ProcResult

    Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
    Dim stackTrace As String = Nothing

    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try

      params.Add(Helpers.ParameterHelper.CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.Input, [FailureCategoryID]))


      Dim returnValue As New Framework.ProcResult With { _
       .ProcName = "usp_DeleteFailureCategory", .RootName = "FailureCategory", .Parameters = params, .ProcType = Constants.Enums.ProcType.DELETE}

        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
        Dim connection As New Framework.Connection
    Dim command As Microsoft.Data.SqlClient.SqlCommand
    Dim startTicks As Long = Date.Now.Ticks

        Try

            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(connection.ConnectionError)
            End If
      command = New Microsoft.Data.SqlClient.SqlCommand
            command.Connection = connection.Conn
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteFailureCategory)
      command.CommandText = returnValue.ProcName
            command.Parameters.AddRange(params.ToArray)
            command.ExecuteNonQuery()

            ' Skipped when running as the web application; otherwise records a cache expiry
            ' through DBWebCacheExpiry using the fixed value shown.
            If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17075)

            returnValue.Finalise(stackTrace, startTicks)

        Catch sex As Microsoft.Data.SqlClient.SqlException
            returnValue.Finalise(stackTrace, startTicks, , , sex)
        Catch ex As Exception
            returnValue.Finalise(stackTrace, startTicks, , ex)
        Finally
            ' In Finally, so delete-related caches are expired even when the delete failed.
            CacheExpiry.ExpireDeleteRelatedCache()
            connection?.CloseConn()
            connection.Dispose()
        End Try

        ' Errors from opening or executing are recorded on this result by Finalise rather than
        ' thrown to the caller.
        Return returnValue

    Finally
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
