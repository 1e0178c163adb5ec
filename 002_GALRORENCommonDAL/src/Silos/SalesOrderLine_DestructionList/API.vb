' Serves the destruction list from an in-memory cache keyed by destroyed date and stock location
' name, and calls the stored procedure only when no live cached item has the same parameters. Get
' drops expired items, scans the rest latest expiry first, and fetches and caches a new DataTable
' on a miss. Unlike the report list API there is no filtering step, so a hit returns the cached
' item itself. Its MasterData is therefore shared with every caller that receives it.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DestructionList
  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_DestructionList"

    ''' <summary>
    ''' True only when exactly one cached item has this tick-based ID.
    ''' </summary>
    Public ReadOnly Property CacheExists(ID As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = ID).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
        Optional DestroyedDate As Date? = Nothing,
        Optional StockLocationName As String = Nothing) As CacheItem

      '1) create a new cacheItem containing the parms - special search Get
      Dim newCacheItem As New CacheItem(DestroyedDate, StockLocationName)
      newCacheItem.ProcName = "usp_GetSalesOrderLine_DestructionList"
      newCacheItem.RootName = "SalesOrderLine_DestructionList"
      newCacheItem.RootDisplayName = "SalesOrderLine_DestructionList"
      Dim sqlError As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try
        '2) tidy the cache - remove expired items
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Count is read once as the loop bound, so each starting item is taken once and added
          ' back only while it has not expired.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        '3) try to match the cacheItem - special search Get
        For Each item In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
          '3a) for max rows matches do a special check
          If item.IsMaxRows Then
            ' Both branches need the date and the name to match. A truncated item uses ExactMatch
            ' for both, while a normal one compares the name with the = operator.
            If Not GeneralHelpers.ExactMatch(item.DestroyedDate, DestroyedDate) OrElse
                    Not GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) Then
              Continue For
            End If

            newCacheItem = item
            Exit For

            '3b) for normal matches do a special check
          Else
            If GeneralHelpers.ExactMatch(item.DestroyedDate, DestroyedDate) AndAlso
                    item.StockLocationName = StockLocationName Then
              newCacheItem = item
              Exit For
            End If
          End If
        Next

        '4) NB no match on a Get!

        '5) if we have no data then we need to invoke the sp
        If newCacheItem.MasterData Is Nothing Then
          ' Reached only on a miss; the settings for this procedure give the timeout, expiry
          ' minutes and row limit.
          newCacheItem.CacheItemID = DateTime.Now.Ticks
          newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionList)
          newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionList)
          newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionList)

          Dim sqlConn As New Framework.Connection
          Dim sqlCmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startMs As Long = DateTime.Now.Ticks

          ' Two reads of SQLParameters give two sets of parameter objects, one stored on the item
          ' and one owned by the command.
          newCacheItem.Parameters = newCacheItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' Raised so that the general Catch passes the connection error to Finalise.
              Throw New Exception(sqlConn.ConnectionError)
            End If

            sqlCmd = New SqlCommand With {
                      .Connection = sqlConn.Conn,
                      .CommandType = CommandType.StoredProcedure,
                      .CommandTimeout = newCacheItem.QueryTimeout,
                      .CommandText = newCacheItem.ProcName
                  }
            sqlCmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

            da.SelectCommand = sqlCmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim rowsFound As Integer = dt.Rows.Count
            ' Nothing when no limit is set, which the If treats as False. For example, a limit of
            ' 1000 with 1200 rows keeps the first 1000 and flags IsMaxRows.
            Dim maxRowsExceeded As Boolean? = If(Not newCacheItem.MaxRows.HasValue, Nothing, rowsFound > newCacheItem.MaxRows)

            If maxRowsExceeded Then
              newCacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
            End If

            newCacheItem.MasterData = dt
            ' Added only after a successful fill, before Finalise runs.
            CacheItemList.Add(newCacheItem)

            newCacheItem.Finalise(sqlError, startMs)

          Catch ex As SqlException
            newCacheItem.Finalise(sqlError, startMs, , , ex)
          Catch ex As Exception
            newCacheItem.Finalise(sqlError, startMs, , ex)
          Finally
            If sqlConn IsNot Nothing Then sqlConn.CloseConn()
            sqlConn.Dispose()
            da.Dispose()
          End Try
          ' Failed fetches skip the max-rows callback.
          If Not newCacheItem.Success Then Return newCacheItem
        End If

        If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

        Return newCacheItem

      Finally
        ' Hides the hourglass on every path, including cache hits where it was never shown.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
