' Serves the destruction-approved report list from an in-memory cache, and calls the stored
' procedure only when no live cached item can answer the request. Get drops expired items from the
' shared CacheItemList, then looks for a reusable item. On a miss it fetches and caches a new
' DataTable, and in every successful case it returns a copy filtered by CacheItem.ApplyLinq. APSV
' supplies the activity time, the per-procedure timeout, expiry and row limit, and the hourglass
' and max-rows callbacks.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DestructionApproved_ReportList
  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_DestructionApproved_ReportList"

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
        Optional IsDisposal As Boolean = Nothing,
        Optional IsTriageRefurbishment As Boolean = Nothing,
        Optional SalesOrderID As Integer? = Nothing) As CacheItem

      '1) create a new cacheItem containing the parms - special search Get
      Dim newCacheItem As New CacheItem(IsDisposal, IsTriageRefurbishment, SalesOrderID)
      newCacheItem.ProcName = "usp_GetSalesOrderLine_DestructionApproved_ReportList"
      newCacheItem.RootName = "SalesOrderLine_DestructionApproved_ReportList"
      newCacheItem.RootDisplayName = "SalesOrderLine_DestructionApproved_ReportList"
      Dim sqlError As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try
        '2) tidy the cache - remove expired items
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' The loop bound is read once, so each item present at the start is taken once and added
          ' back at the end only if it has not yet expired.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        '3) try to match the cacheItem - special search Get
        For Each item In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
          '3a) for max rows matches do a special check
          If item.IsMaxRows Then
            ' Items are scanned latest expiry first. A truncated item answers only a request with
            ' identical parameters, because rows beyond MaxRows were never kept and filtering
            ' cannot bring them back.
            If Not GeneralHelpers.ExactMatch(item.IsDisposal, IsDisposal) OrElse
                    Not GeneralHelpers.ExactMatch(item.IsTriageRefurbishment, IsTriageRefurbishment) OrElse
                    Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
              Continue For
            End If

            newCacheItem = item
            Exit For

            '3b) for normal matches do a special check
          Else
            ' A cached flag of False matches either requested value, because ApplyLinq narrows the
            ' rows afterwards, while a cached True matches only True. For example, a cached item
            ' (False, False, 7) serves a request (True, False, 7), but SalesOrderID must match
            ' exactly.
            If (Not item.IsDisposal OrElse item.IsDisposal = IsDisposal) AndAlso
                    (Not item.IsTriageRefurbishment OrElse item.IsTriageRefurbishment = IsTriageRefurbishment) AndAlso
                    GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
              newCacheItem = item
              Exit For
            End If
          End If
        Next

        '4) NB no match on a Get!

        '5) if we have no data then we need to invoke the sp
        If newCacheItem.MasterData Is Nothing Then
          ' Reached only on a miss: the item gets a tick-based ID plus the timeout, expiry minutes
          ' and row limit configured for this procedure.
          newCacheItem.CacheItemID = DateTime.Now.Ticks
          newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionApproved_ReportList)
          newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionApproved_ReportList)
          newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionApproved_ReportList)

          Dim sqlConn As New Framework.Connection
          Dim sqlCmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startMs As Long = DateTime.Now.Ticks

          ' Each read of SQLParameters builds new SqlParameter objects, so the list stored in
          ' Parameters and the one added to the command are separate, since an ADO.NET parameter
          ' can sit in only one collection.
          newCacheItem.Parameters = newCacheItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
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
            ' With no MaxRows configured the result is Nothing, which the If below treats as
            ' False. For example, MaxRows 500 with 620 rows found sets IsMaxRows and keeps the
            ' first 500 rows.
            Dim maxRowsExceeded As Boolean? = If(Not newCacheItem.MaxRows.HasValue, Nothing, rowsFound > newCacheItem.MaxRows)

            If maxRowsExceeded Then
              newCacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
            End If

            newCacheItem.MasterData = dt
            ' Only a successful fill reaches this Add, so failed fetches are never cached.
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
          ' A failed item is returned unfiltered and without the max-rows callback.
          If Not newCacheItem.Success Then Return newCacheItem
        End If

        If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

        ' ApplyLinq builds a new DataTable, so the caller never holds the cached table.
        Return newCacheItem.ApplyLinq(IsDisposal, IsTriageRefurbishment)

      Finally
        ' Runs on every path, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
