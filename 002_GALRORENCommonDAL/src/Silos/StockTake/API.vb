' Reads and saves stock take records through stored procedures, keeping read results in a
' per-instance in-memory cache. Get first purges expired entries from CacheItemList, then reuses a
' cached result whose StocktakeID matches. Only on a miss does it open a connection, fill a
' DataTable, trim it to the configured row limit and add it to the cache. Save runs the save
' procedure, returns the ID from the output parameter and then expires related cache entries
' whether or not the save succeeded. Both methods record the activity time, wrap their database
' work in the shared show and hide hourglass callbacks, and report each outcome through Finalise.
Imports Microsoft.Data.SqlClient

Namespace Silos.StockTake

  Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockTake"

    ''' <summary>
    ''' True only when exactly one cached entry carries the given CacheItemID; IDs come from
    ''' DateTime.Now.Ticks at fetch time, so two entries with the same ID would make this False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                          Optional StocktakeID As Nullable(Of Integer) = Nothing
                         ) As CacheItem

      ' Starts as a cache-miss item built from the request and is replaced below if a cached
      ' result matches; the MasterData check further down tells the two cases apart.
      Dim cacheItm As New CacheItem(StocktakeID)

      cacheItm.ProcName = "usp_GetStockTake"
      cacheItm.RootName = "StockTake"
      cacheItm.RootDisplayName = "StockTake"


      Dim errMessage As String = Nothing

      ' Updated on every call, cache hits included.
      Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try

        'Remove all expired results
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Visits each entry once, because the loop bound is read once at the start; a taken item
          ' is put back only if its ExpiryDateTime is still ahead, so expired entries drop out of
          ' the collection.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        'Get the latest cacheItem. If we have found a data set for the current parameter list
        'then use that. return the most recent result
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' Entries with the latest ExpiryDateTime are checked first, so the newest match wins;
          ' both branches reuse only an exact StocktakeID match, so a truncated result is never
          ' served for a different ID.
          If item.IsMaxRows = True Then
            If Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
              cacheItm = item
              Exit For
            End If
          Else
            If (Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID)) _
            Then
              cacheItm = item
              Exit For
            End If
          End If
        Next

        ' MasterData is still empty here only when no cached entry matched, so the query runs just
        ' on a cache miss.
        If cacheItm.MasterData Is Nothing Then

          ' The ticks give the entry the ID that CacheExists looks up; timeout, expiry minutes and
          ' row limit come from per-procedure settings.
          cacheItm.CacheItemID = DateTime.Now.Ticks
          cacheItm.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTake)
          cacheItm.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTake)
          cacheItm.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTake)
          Dim GALRORENConnection As New Framework.Connection
          Dim dbCommand As SqlCommand
          Dim sqlDA = New SqlDataAdapter
          Dim dt = New DataTable
          Dim CommandStart = DateTime.Now.Ticks

          cacheItm.Parameters = cacheItm.SQLParameters

          Try

            ' The hourglass is shown only when the database is actually hit; the outer Finally
            ' hides it on every path, including cache hits.
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            ' A failed open is turned into an exception so it reaches the generic Catch and is
            ' reported through Finalise like any other failure.
            If Not GALRORENConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(GALRORENConnection.ConnectionError)
            End If

            dbCommand = New SqlCommand With {
              .Connection = GALRORENConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItm.QueryTimeout,
              .CommandText = cacheItm.ProcName
            }

            dbCommand.Parameters.AddRange(cacheItm.SQLParameters.ToArray)

            sqlDA.SelectCommand = dbCommand

            ' BeginLoadData and EndLoadData suspend notifications, index upkeep and constraint
            ' checks while Fill loads the rows.
            dt.BeginLoadData()
            sqlDA.Fill(dt)
            dt.EndLoadData()

            'check to see if query exceeded max rows
            Dim tblCount = dt.Rows.Count
            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
            ' first 500 rows are kept; CopyToDataTable throws on an empty sequence, so a MaxRows
            ' of 0 with rows returned ends in the generic Catch.
            If tblCount > cacheItm.MaxRows Then
              cacheItm.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItm.MaxRows).CopyToDataTable
            End If

            cacheItm.MasterData = dt
            ' Only a successful fill is cached; on any exception the item is finalised as failed
            ' and never added.
            CacheItemList.Add(cacheItm)

            cacheItm.Finalise(errMessage, CommandStart)

          Catch sqlex As SqlException

            ' SQL errors go in a different argument position of Finalise than other exceptions.
            cacheItm.Finalise(errMessage, CommandStart, , , sqlex)

          Catch ex As Exception

            cacheItm.Finalise(errMessage, CommandStart, , ex)

          Finally

            ' Runs on success and on failure, so the connection and adapter are released before
            ' the method returns.
            If GALRORENConnection IsNot Nothing Then
              GALRORENConnection.CloseConn()
            End If

            GALRORENConnection.Dispose()
            sqlDA.Dispose()

          End Try

          ' A failed fetch returns at once and skips the max-rows callback.
          If cacheItm.Success = False Then
            Return cacheItm
          End If

        End If

        ' Checked for cached and fresh results alike, so the callback fires on every call that
        ' returns a truncated set.
        If cacheItm.IsMaxRows = True Then
          Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItm)
        End If

        Return cacheItm

      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke


      End Try


    End Function

    ''' <summary>
    ''' StocktakeID is sent as InputOutput, so the value the procedure writes back becomes
    ''' ReturnValue; errors from the database work are not thrown but come back inside the
    ''' ProcResult after Finalise.
    ''' </summary>
    Public Function Save(ByVal LocationID As Nullable(Of Integer), ByVal StocktakeID As Nullable(Of Integer), ByVal StockTakeTypeID As Nullable(Of Integer),
                         ByVal ConsignmentClientID As Nullable(Of Integer)) As Framework.ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim errMessage As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try

        Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.InputOutput, StocktakeID))
        Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockTakeTypeID", SqlDbType.Int, ParameterDirection.Input, StockTakeTypeID))
        Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))


        Dim procParams = New Framework.ProcResult With
          {
            .ProcName = "usp_SaveStockTake",
            .RootName = "StockTake",
            .Parameters = Parameters,
            .ProcType = Constants.Enums.ProcType.SAVE
          }

        Common.Helpers.APSV.ShowDALHourGlass?.Invoke

        Dim GALRORENConnection As New Framework.Connection
        Dim dbCommand As SqlCommand


        Dim CommandStart = DateTime.Now.Ticks

        Try

          If Not GALRORENConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(GALRORENConnection.ConnectionError)
          End If

          dbCommand = New SqlCommand With {
            .Connection = GALRORENConnection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockTake),
            .CommandText = procParams.ProcName
          }

          dbCommand.Parameters.AddRange(Parameters.ToArray)

          dbCommand.ExecuteNonQuery()

          ' A DBNull output means the procedure gave no ID; throwing here makes the generic Catch
          ' record the save as failed.
          If dbCommand.Parameters("@StocktakeID").Value Is System.DBNull.Value Then
            Throw New Exception("No value was returned for StocktakeID")
          Else
            procParams.ReturnValue = dbCommand.Parameters("@StocktakeID").Value
          End If

          ' The shared web cache expiry record is updated only outside web mode, and only after a
          ' successful save.
          If Common.Helpers.APSV.IsWeb = False Then
            Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20776)
          End If
          procParams.Finalise(errMessage, CommandStart)

        Catch sqlex As SqlException

          procParams.Finalise(errMessage, CommandStart, , , sqlex)

        Catch ex As Exception

          procParams.Finalise(errMessage, CommandStart, , ex)

        Finally

          ' Placed in Finally, so related caches are expired even when the save failed.
          CacheExpiry.ExpireSaveRelatedCache()

          If GALRORENConnection IsNot Nothing Then
            GALRORENConnection.CloseConn()
          End If

          GALRORENConnection.Dispose()

        End Try

        Return procParams

      Finally
        ' Runs on every exit and matches the Show call above.
        Common.Helpers.APSV.HideDALHourGlass?.Invoke

      End Try

    End Function

  End Class

End Namespace
