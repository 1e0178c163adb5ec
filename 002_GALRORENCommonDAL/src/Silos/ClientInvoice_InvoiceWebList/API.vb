' Serves the ClientInvoice_InvoiceWebList stored procedure through an in-memory cache kept by each
' API instance. Get resolves the web user, prunes expired entries, and looks for a cached result
' that can answer the request. Only on a miss does it run the procedure, cap the rows and add the
' new item to CacheItemList. Whether the item is cached or freshly filled, it is passed to
' CacheItem.ApplyLinq, which returns a new item with its own table, so callers never receive the
' cached table itself.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.ClientInvoice_InvoiceWebList
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Shared by every Get call on this instance; items enter only after a successful fill and leave
  ''' only when the pruning loop finds them expired.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ClientInvoice_InvoiceWebList"
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one entry carries the ID, so a missing ID and a duplicated ID both
      ' give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  Public Function [Get](Optional InvoiceDateFrom As Date? = Nothing, Optional InvoiceDateTo As Date? = Nothing, Optional ClientID As Integer? = Nothing, Optional InvoiceTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim thisCacheItem As New CacheItem(InvoiceDateFrom, InvoiceDateTo, ClientID, InvoiceTypeID)
    thisCacheItem.ProcName = "usp_GetClientInvoice_InvoiceWebList"
    thisCacheItem.RootName = "ClientInvoice_InvoiceWebList"
    thisCacheItem.RootDisplayName = "ClientInvoice_InvoiceWebList"
    Dim compositeUserName As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now
    Try
      ' In web mode, a request with no WebUID is finalised without data and returned before the
      ' cache or the database is touched.
      If APSV.IsWeb AndAlso Not WebUID.HasValue Then
        thisCacheItem.Finalise(compositeUserName, Nothing, Nothing, Nothing, Nothing, True)
        Return thisCacheItem
      Else
        If WebUID.HasValue Then
          Dim user As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not user.Success Then
            thisCacheItem.Finalise(compositeUserName, Nothing, user.ExtendedErrorMessage, Nothing, Nothing, False)
            Return thisCacheItem
          Else
            compositeUserName = user.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If
      End If

      'Remove expired cache 
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' The loop bound is read once, so each item is taken once and put back only if it has not
        ' expired.
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then
          CacheItemList.Add(item)
        End If
      Next

      'Check for possible match in existing (newest cache first)
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
        ' A truncated result lacks rows beyond MaxRows, so it is reused only for identical
        ' filters. A complete result fetched without a client or type filter also serves narrower
        ' requests, because ApplyLinq filters later. For example, an entry cached with ClientID
        ' Nothing answers a request for ClientID 5 with the same dates.
        If item.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(item.InvoiceDateFrom, InvoiceDateFrom) OrElse
             Not GeneralHelpers.ExactMatch(item.InvoiceDateTo, InvoiceDateTo) OrElse
             Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) OrElse
             Not GeneralHelpers.ExactMatch(item.InvoiceTypeID, InvoiceTypeID) Then
            Continue For
          Else
            thisCacheItem = item
            Exit For
          End If
        ElseIf GeneralHelpers.ExactMatch(item.InvoiceDateFrom, InvoiceDateFrom) AndAlso
               GeneralHelpers.ExactMatch(item.InvoiceDateTo, InvoiceDateTo) AndAlso
               (Not item.ClientID.HasValue OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) AndAlso
               (Not item.InvoiceTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.InvoiceTypeID, InvoiceTypeID)) Then
          ' The cached item already has MasterData, which makes the database block below skip.
          thisCacheItem = item
          Exit For
        End If
      Next


      'Call DAL method
      If thisCacheItem.MasterData Is Nothing Then
        thisCacheItem.CacheItemID = DateTime.Now.Ticks
        ' Timeout, cache lifetime and row cap are looked up for this procedure on each miss.
        thisCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice_InvoiceWebList)
        thisCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice_InvoiceWebList)
        thisCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice_InvoiceWebList)
        Dim thisConnection As New Connection
        Dim thisAdapter As New SqlDataAdapter
        Dim thisDataTable As New DataTable
        Dim dalStartTicks As Long = DateTime.Now.Ticks
        ' SQLParameters builds fresh SqlParameter objects on every read, so the list stored here
        ' and the one given to the command stay separate; a parameter cannot belong to two
        ' commands.
        thisCacheItem.Parameters = thisCacheItem.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          'Open connection
          If Not thisConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(thisConnection.ConnectionError)
          End If

          'Get data from database
          Dim thisCommand As New SqlCommand With {.Connection = thisConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = thisCacheItem.QueryTimeout, .CommandText = thisCacheItem.ProcName}
          thisCommand.Parameters.AddRange(thisCacheItem.SQLParameters.ToArray)
          thisAdapter.SelectCommand = thisCommand
          thisDataTable.BeginLoadData()
          thisAdapter.Fill(thisDataTable)
          thisDataTable.EndLoadData()
          'Limit rows if maxrows exceeded
          If (thisDataTable.Rows.Count > thisCacheItem.MaxRows) Then
            thisCacheItem.IsMaxRows = True
            thisDataTable = thisDataTable.AsEnumerable.Take(thisCacheItem.MaxRows.Value).CopyToDataTable
          End If

          'Store master data
          thisCacheItem.MasterData = thisDataTable

          ' Reached only when the fill succeeded, so failed queries are never cached.
          CacheItemList.Add(thisCacheItem)

          thisCacheItem.Finalise(compositeUserName, dalStartTicks, Nothing, Nothing, Nothing, False)
        Catch sqlex As SqlException
          thisCacheItem.Finalise(compositeUserName, dalStartTicks, Nothing, Nothing, sqlex, False)
        Catch ex As Exception
          thisCacheItem.Finalise(compositeUserName, dalStartTicks, Nothing, ex, Nothing, False)
        Finally
          If thisConnection IsNot Nothing Then
            thisConnection.CloseConn()
          End If
          thisConnection.Dispose()
          thisAdapter.Dispose()
        End Try

        If Not thisCacheItem.Success Then
          Return thisCacheItem
        End If
      End If

      ' Cache hits reach this as well, because IsMaxRows stays on the cached item.
      If thisCacheItem.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(thisCacheItem)
      End If

      'Return Data
      Return thisCacheItem.ApplyLinq(ClientID, InvoiceTypeID, WebUID)

    Finally
      ' Runs on every exit, including the early returns that never showed the hourglass.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function
End Class
End Namespace
