' Fetches the foreign-asset pending summary list through a stored procedure and caches the results
' in each API instance. Get first drops expired entries, then looks for a cached item whose
' filters are the same as the request or broader. Only when none is found does it query the
' database, cut the rows to the configured cap and add the new item to CacheItemList. Either way,
' CacheItem.ApplyLinq narrows the result to the caller's filters. APSV hooks show and hide a busy
' indicator around the work and report truncated results.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

#Region " Query "


Namespace Silos.SalesOrderLine_ForeignAssetPendingSummaryList

Public Class API
#Region " Properties "
  ''' <summary>
  ''' Server, database and login that OpenConn uses on every cache miss.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by all Get calls on this instance; an entry stays until a later Get finds it expired.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrderLine_ForeignAssetPendingSummaryList"
  ''' <summary>
  ''' Default property, so api(id) works; it is true only when exactly one cached entry has that
  ''' CacheItemID.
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
  Public Function [Get](Optional ConsignmentClientID As Integer? = Nothing,
                        Optional HasConsignmentEmailNotSent As Boolean = False,
                        Optional HasActiveForeignAssetRecipient As Boolean = False) As CacheItem
    Dim item As New CacheItem(ConsignmentClientID, HasConsignmentEmailNotSent, HasActiveForeignAssetRecipient)
    item.ProcName = "usp_GetSalesOrderLine_ForeignAssetPendingSummaryList"
    item.RootName = "SalesOrderLine_ForeignAssetPendingSummaryList"
    item.RootDisplayName = "SalesOrderLine_ForeignAssetPendingSummaryList"
    Dim ModifiersStr As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      ' Takes each current entry once and puts it back only if it has not expired. With the
      ' default queue-backed collection, the surviving entries keep their order and stale ones are
      ' removed.
      For i As Integer = 1 To CacheItemList.Count
        Dim itm As CacheItem = Nothing
        If CacheItemList.TryTake(itm) AndAlso itm.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itm)
      Next
      ' Latest expiry first, so the most recently fetched matching entry wins.
      For Each itm In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' A truncated entry holds only some of the rows, so filtering it could miss matches; it is
        ' reused only when all three filters match exactly.
        If itm.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(itm.ConsignmentClientID, ConsignmentClientID) OrElse
              Not GeneralHelpers.ExactMatch(itm.HasConsignmentEmailNotSent, HasConsignmentEmailNotSent) OrElse
              Not GeneralHelpers.ExactMatch(itm.HasActiveForeignAssetRecipient, HasActiveForeignAssetRecipient) Then
            Continue For
          End If
          item = itm
          Exit For
        End If
        ' An untruncated entry is reused when each of its filters is unset or equal to the
        ' request, so its rows cover the request. Example: an entry cached with no client and both
        ' flags False serves a request for client 5 with HasConsignmentEmailNotSent True, and
        ' ApplyLinq then keeps only those rows.
        If itm.ConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(itm.ConsignmentClientID, ConsignmentClientID) Then
          If Not itm.HasConsignmentEmailNotSent OrElse itm.HasConsignmentEmailNotSent = HasConsignmentEmailNotSent Then
            If Not itm.HasActiveForeignAssetRecipient OrElse itm.HasActiveForeignAssetRecipient = HasActiveForeignAssetRecipient Then
              item = itm
              Exit For
            End If
          End If
        End If
      Next
      ' A fresh item from the constructor has no MasterData, so this means no cached entry
      ' matched.
      If item.MasterData Is Nothing Then
        ' The tick count gives the entry the ID that CacheExists looks up.
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetPendingSummaryList)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetPendingSummaryList)
        item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetPendingSummaryList)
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
          ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and the item
          ' is flagged, so later lookups treat it as partial.
          If item.MaxRows.HasValue AndAlso dt.Rows.Count > item.MaxRows.Value Then
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
          End If
          item.MasterData = dt
          ' New entries enter the cache only here, before Finalise records the outcome.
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
        ' A failed fetch is returned unfiltered, so the caller can read the outcome that Finalise
        ' recorded.
        If Not item.Success Then
          Return item
        End If
      End If
      If item.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If
      ' Returns a new item narrowed to the caller's filters, not the cached entry itself.
      Return item.ApplyLinq(ConsignmentClientID, HasConsignmentEmailNotSent, HasActiveForeignAssetRecipient)
    Finally
      ' Runs on every exit, cache hit or miss, and pairs with the show call made inside the fetch.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region
End Class

End Namespace
#End Region
