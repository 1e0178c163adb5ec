' Fetches invalid sales-order-line imports through a stored procedure and caches the results in
' each API instance, keyed only by SalesOrderID. Get removes expired entries and reuses a cached
' entry whose SalesOrderID matches exactly. Otherwise it queries the database, caps the rows and
' caches the new item. No filtering step follows, so a cache hit returns the cached entry itself.
' APSV hooks show and hide a busy indicator and report truncated results.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers


Namespace Silos.SalesOrderLine_InvalidImport

Public Class API
#Region " Properties "
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrderLine_InvalidImport"
  ''' <summary>
  ''' Default property; it is true only when exactly one cached entry has that CacheItemID.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(
         Function(item As CacheItem)
           Return item.CacheItemID = id
         End Function).Count = 1
    End Get
  End Property
#End Region
#Region " Methods "
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
    Dim item As New CacheItem(SalesOrderID)
    item.ProcName = "usp_GetSalesOrderLine_InvalidImport"
    item.RootName = "SalesOrderLine_InvalidImport"
    item.RootDisplayName = "SalesOrderLine_InvalidImport"
    Dim ModifiersStr As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      ' Takes each entry once and re-adds it only if it has not expired, which drops stale entries
      ' and keeps the rest in queue order.
      For i As Integer = 1 To CacheItemList.Count
        Dim itm As CacheItem = Nothing
        If CacheItemList.TryTake(itm) AndAlso itm.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itm)
      Next
      For Each itm In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' Truncated and untruncated entries face the same SalesOrderID test, so truncation changes
        ' nothing here beyond the report further down.
        If itm.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(itm.SalesOrderID, SalesOrderID) Then
            Continue For
          End If
          item = itm
          Exit For
        End If
        ' Reuse needs an exact match because nothing filters the result afterwards, and a broader
        ' entry would return extra rows.
        If GeneralHelpers.ExactMatch(itm.SalesOrderID, SalesOrderID) Then
          item = itm
          Exit For
        End If
      Next
      ' No MasterData means no cached entry matched, so the database is queried.
      If item.MasterData Is Nothing Then
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_InvalidImport)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_InvalidImport)
        item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_InvalidImport)
        Dim cn As New Connection
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim QueryStart As Long = Date.Now.Ticks
        item.Parameters = item.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If
          cmd = New SqlCommand With {
            .Connection = cn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = item.QueryTimeout,
            .CommandText = item.ProcName}
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          ' Example: with MaxRows 200 and 250 rows returned, the first 200 are kept and IsMaxRows
          ' is set.
          If item.MaxRows.HasValue AndAlso dt.Rows.Count > item.MaxRows.Value Then
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
          End If
          item.MasterData = dt
          ' The only place a new entry joins the cache.
          CacheItemList.Add(item)
          item.Finalise(ModifiersStr, QueryStart, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          item.Finalise(ModifiersStr, QueryStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          item.Finalise(ModifiersStr, QueryStart, Nothing, ex, Nothing, False)
        Finally
          cn?.CloseConn()
          cn.Dispose()
          da.Dispose()
        End Try
        ' A failed fetch returns at once with the outcome from Finalise and skips the max-rows
        ' report.
        If Not item.Success Then
          Return item
        End If
      End If
      If item.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If
      ' Callers receive the cached instance, so they share its MasterData with later cache hits.
      Return item
    Finally
      ' Runs on every exit, including cache hits where no show call was made.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region
End Class

Public Class CacheExpiry
End Class

End Namespace
