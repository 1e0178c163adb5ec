' Serves the client invoice line type grid list from a per-instance cache that sits in front of
' the usp_GetClientInvoiceLineType_GridList stored procedure. Get first drops expired entries from
' CacheItemList. It then looks for a cached entry whose parameters can answer the request. On a
' miss it runs the procedure, caps the rows at MaxRows, stores the new entry and finalises it.
' Either way the entry passes through CacheItem.ApplyLinq, so callers get a filtered copy and
' never the cached table itself.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientInvoiceLineType_GridList
  Public Class API

    ''' <summary>
    ''' Used by every fetch to open a new connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by Get and CacheExists; ClientInvoiceLineType_IsSelected's CacheExpiry empties it, so
    ''' the next Get fetches again.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceLineType_GridList"

    ''' <summary>
    ''' True only when exactly one cached entry carries the given id, so both zero matches and
    ''' duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' SQL and other errors are recorded on the returned item by Finalise rather than thrown; on
    ''' success the returned item holds a filtered copy of the data.
    ''' </summary>
    Public Function [Get](Optional ByVal ClientID As Integer? = Nothing, Optional ByVal IsSelected As Boolean = False) As CacheItem

      ' Starts with MasterData set to Nothing. If the cache search below finds no match, it stays
      ' Nothing, and that triggers the database fetch.
      Dim result As CacheItem = New CacheItem(ClientID, IsSelected)
      result.ProcName = "usp_GetClientInvoiceLineType_GridList"
      result.RootName = "ClientInvoiceLineType_GridList"
      result.RootDisplayName = "ClientInvoiceLineType_GridList"
      Dim currentUserID As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        'source data and exists?             
        Dim takenItem As CacheItem = Nothing
        ' Takes each item once and puts it back only if it has not expired, so expired entries
        ' drop out. Count is read once, when the loop starts.
        For takeIndex As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
            CacheItemList.Add(takenItem)
          End If
        Next

        'get and apply - pick the safest first
        For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' Entries are tried latest expiry first. A truncated entry (IsMaxRows) holds only part
          ' of the rows, so it may answer only a request with the same ClientID and IsSelected.
          If cachedItem.IsMaxRows Then
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsSelected, IsSelected) Then
              result = cachedItem
              Exit For
            End If

          Else
            'keep checking!
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
              ' A complete entry fetched with IsSelected False can answer either flag, because
              ' ApplyLinq filters selected rows locally; an entry fetched with True answers only
              ' True. For example, cached (5, False) serves a request for (5, True).
              If Not cachedItem.IsSelected OrElse (cachedItem.IsSelected = IsSelected) Then
                result = cachedItem
                Exit For
              End If

            End If

          End If

        Next

        ' No usable cache entry was found, so fetch from the database.
        If result.MasterData Is Nothing Then

          ' The tick count of now becomes the id that CacheExists looks up.
          result.CacheItemID = DateTime.Now.Ticks

          ' Timeout, cache expiry and row cap all come per procedure from the data layer.
          result.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLineType_GridList)
          result.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLineType_GridList)
          result.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLineType_GridList)


          Dim connection As New Connection
          Dim dataAdapter As New SqlClient.SqlDataAdapter
          Dim table_result As New DataTable
          Dim [start] As Long = DateTime.Now.Ticks
          result.Parameters = result.SQLParameters

          Try
            'show hourglass
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception, so it is finalised through the generic catch
            ' below.
            If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(connection.ConnectionError)
            End If

            Dim sqlCommand As New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)

            dataAdapter.SelectCommand = sqlCommand
            ' BeginLoadData suspends notifications and constraint checks while Fill loads the
            ' rows.
            table_result.BeginLoadData()
            dataAdapter.Fill(table_result)
            table_result.EndLoadData()

            Dim fetchedRowCount As Integer = table_result.Rows.Count
            ' Example: with MaxRows 500 and 650 rows fetched, IsMaxRows becomes True and the first
            ' 500 rows are kept. If MaxRows has no value, the comparison gives Nothing and the cap
            ' is skipped.
            If fetchedRowCount > result.MaxRows Then
              result.IsMaxRows = True
              table_result = table_result.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
            End If

            'remember cache table                   
            result.MasterData = table_result

            ' Only a successful fetch reaches this line; an exception jumps past it, so failures
            ' are never cached.
            CacheItemList.Add(result)

            'finalise
            result.Finalise(currentUserID, [start])

          Catch ex As SqlClient.SqlException
            result.Finalise(currentUserID, [start], SQLException:=ex)

          Catch ex As Exception
            result.Finalise(currentUserID, [start], Exception:=ex)

          Finally
            'close connection
            If connection IsNot Nothing Then connection.CloseConn()
            connection.Dispose()

            dataAdapter.Dispose()
          End Try

          'return any critical errors or no data
          If result.Success = False Then
            ' A failed result is returned unfiltered, because its MasterData may be Nothing and
            ' ApplyLinq reads it.
            Return result
          End If

        End If

        If result.IsMaxRows Then
          ' Runs for cache hits as well as fresh fetches, so a truncated cached entry is reported
          ' every time it is served.
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)
        End If

        ' Filters into a new item so the cached MasterData stays intact for later requests.
        Return result.ApplyLinq(IsSelected)

      Finally
        'hourglass
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
