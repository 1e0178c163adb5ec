' Reads and saves dispatch-pallet stock location rows through two stored procedures, keeping read
' results in an in-memory cache held by each API instance. Get first drops expired cache entries
' and then returns the newest entry whose StockLocationID matches the request. Only on a miss does
' it query the database, trim the rows to the configured maximum and add the new entry to the
' cache. Save runs the save procedure, reads back the output ID and then triggers the save-related
' cache expiry. Both methods stamp APSV.LastActivityDateTime, and both hide the hourglass in an
' outer Finally so the hide callback runs on every exit path.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants.Enums
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_DispatchPallet

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Holds every cached result of Get; within this class, entries are removed only by the expiry
    ''' pass at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_DispatchPallet"

    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID, so both no match and a
    ''' duplicate ID give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        'see if it exists in the cache
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Result starts as an unfilled item for the requested ID and is replaced by a cached item on a
    ''' hit, so MasterData still being Nothing afterwards marks a cache miss.
    ''' </summary>
    Function [Get](Optional StockLocationID As Integer? = Nothing) As CacheItem

      'perform cache expiry mechanism
      Dim Result As CacheItem = New CacheItem(StockLocationID) With {
          .ProcName = "usp_GetStockLocation_DispatchPallet",
          .RootName = "StockLocation_DispatchPallet",
          .RootDisplayName = "StockLocation_DispatchPallet"}
      Dim ErrMsg As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try

        'if cache expired clean it from the cache. Leaving it in the cache 
        'will continuously add to the cache if it never gets a 'Get' request. 
        For i As Integer = 1 To CacheItemList.Count
          ' Count is read once when the loop starts, so each item present then is taken once. The
          ' default queue order puts re-added unexpired items at the back, so no item is checked
          ' twice.
          Dim ExpiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(ExpiredItem) AndAlso ExpiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(ExpiredItem)
        Next

        'determine the reference to use for the item configured for return to the consumer
        For Each CachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' Newest entries are checked first. Both branches accept an item only when its
          ' StockLocationID exactly matches the request, so a trimmed (IsMaxRows) entry is reused
          ' just like a full one.
          If CachedItem.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(CachedItem.StockLocationID, StockLocationID) Then Continue For
            Result = CachedItem
            Exit For
          Else
            If GeneralHelpers.ExactMatch(CachedItem.StockLocationID, StockLocationID) Then
              Result = CachedItem
              Exit For
            End If
          End If
        Next

        'if the data wasnt in the cache then go get it from the db
        If Result.MasterData Is Nothing Then

          'set the filters and order for the cache item
          Result.CacheItemID = Date.Now.Ticks
          ' Ticks give the new entry a time-based ID, which CacheExists looks up. The timeout,
          ' expiry minutes and row limit all come from per-procedure settings.
          Result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPallet)
          Result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPallet)
          Result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPallet)

          'call the proc
          Dim dbConn As New Connection, SQLCmd As SqlCommand, dba As New SqlDataAdapter, MasterDT As New DataTable
          Dim callStartTicks As Long = Date.Now.Ticks
          Result.Parameters = Result.SQLParameters
          Try
            ' The hourglass is shown only on a cache miss, but the outer Finally hides it on every
            ' path.
            APSV.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception carrying the connection error, which the general
            ' catch records in the result.
            If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
            SQLCmd = New SqlCommand With {
              .Connection = dbConn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Result.QueryTimeout,
              .CommandText = Result.ProcName
            }
            SQLCmd.Parameters.AddRange(Result.SQLParameters.ToArray)
            dba.SelectCommand = SQLCmd
            MasterDT.BeginLoadData()
            dba.Fill(MasterDT)
            MasterDT.EndLoadData()

            'if exceeding rows only use allowed max rows and mark the master data accordingly
            Dim RowCount As Integer = MasterDT.Rows.Count
            ' With MaxRows = 500 and 620 rows returned, only the first 500 rows are kept and
            ' IsMaxRows is set; when MaxRows is Nothing, no rows are trimmed.
            If Result.MaxRows IsNot Nothing AndAlso
              RowCount > Result.MaxRows Then
              Result.IsMaxRows = True
              MasterDT = MasterDT.AsEnumerable.Take(Result.MaxRows.Value).CopyToDataTable
            End If
            Result.MasterData = MasterDT
            ' The entry goes into the cache before Finalise runs.
            CacheItemList.Add(Result)
            Result.Finalise(ErrMsg, callStartTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlException
            ' SQL errors and other errors are passed in different Finalise argument positions.
            Result.Finalise(ErrMsg, callStartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            Result.Finalise(ErrMsg, callStartTicks, Nothing, ex, Nothing, False)
          Finally
            dbConn?.CloseConn()
            dbConn.Dispose()
            dba.Dispose()
          End Try
          ' A failed load returns here, so HandleDALIsMaxRows is not raised for it.
          If Not Result.Success Then
            Return Result
          End If
        End If
        ' Raised for a trimmed result whether it came from the database or from the cache.
        If Result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(Result)
        Return Result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Function Save(IsActive As Boolean, LayerCount As Integer?, DispatchPalletStockLocationID As Integer?, DispatchLoadID As Integer?) As ProcResult
      Dim SQLParameters As New List(Of SqlParameter), ErrMsg As String = Nothing
      APSV.LastActivityDateTime = Date.Now
      Try
        SQLParameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        SQLParameters.Add(ParameterHelper.CreateParameter("LayerCount", SqlDbType.Int, ParameterDirection.Input, LayerCount))
        ' InputOutput direction lets the procedure's output value for this ID be read back after
        ' execution.
        SQLParameters.Add(ParameterHelper.CreateParameter("DispatchPalletStockLocationID", SqlDbType.Int, ParameterDirection.InputOutput, DispatchPalletStockLocationID))
        SQLParameters.Add(ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID))
        Dim Result As New ProcResult With {
          .ProcName = "usp_SaveStockLocation_DispatchPallet",
          .RootName = "StockLocation_DispatchPallet",
          .Parameters = SQLParameters,
          .ProcType = ProcType.SAVE
        }

        APSV.ShowDALHourGlass?.Invoke()

        Dim dbConn As New Connection
        Dim SQLCmd As SqlCommand, callStartTicks As Long = Date.Now.Ticks
        Try
          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
          SQLCmd = New SqlCommand With {
            .Connection = dbConn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockLocation_DispatchPallet),
            .CommandText = Result.ProcName
          }
          SQLCmd.Parameters.AddRange(SQLParameters.ToArray)
          SQLCmd.ExecuteNonQuery()
          ' A DBNull output is turned into an exception, so the call ends as a failed result
          ' instead of returning no ID.
          If SQLCmd.Parameters("@DispatchPalletStockLocationID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for DispatchPalletStockLocationID")
          Else
            Result.ReturnValue = SQLCmd.Parameters("@DispatchPalletStockLocationID").Value
          End If

          ' Outside the web host, a web cache expiry is recorded through DBWebCacheExpiry.Save.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20625)

          Result.Finalise(ErrMsg, callStartTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          Result.Finalise(ErrMsg, callStartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          Result.Finalise(ErrMsg, callStartTicks, Nothing, ex, Nothing, False)
        Finally
          ' This runs in Finally, so the save-related cache is expired after failed saves as well
          ' as successful ones.
          CacheExpiry.ExpireSaveRelatedCache()
          dbConn?.CloseConn()
          dbConn.Dispose()
        End Try
        Return Result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
