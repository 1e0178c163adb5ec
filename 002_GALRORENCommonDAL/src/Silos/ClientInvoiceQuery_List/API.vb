' Returns client invoice query lists for an optional invoice ID, served from an in-memory cache
' when a matching entry exists and otherwise read from usp_GetClientInvoiceQuery_List. Get
' resolves the caller's user name, prunes expired entries and searches the cache. Only on a miss
' does it query, cap and store the table. A successful result always goes through ApplyLinq, so
' the caller gets a filtered copy.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Framework.Connection
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity
Imports GALROREN.Common.DAL.Silos.RowSecurity
Imports GALROREN.Common.DAL.Silos.ClientInvoiceQuery_List

Namespace Silos.ClientInvoiceQuery_List

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceQuery_List"

    ''' <summary>
    ''' True only when exactly one cached entry has this CacheItemID; no match and duplicate matches
    ''' both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.AsEnumerable.Count(Function(item) item.CacheItemID = id) = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ClientInvoiceID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem
      Dim item As New CacheItem(ClientInvoiceID:=ClientInvoiceID)
      item.ProcName = "usp_GetClientInvoiceQuery_List"
      item.RootName = "ClientInvoiceQuery_List"
      item.RootDisplayName = "ClientInvoiceQuery_List"
      Dim CompositeUserName As String = Nothing
      LastActivityDateTime = Date.Now
      Try
        ' In web mode, a call without a user returns at once without touching the cache or the
        ' database.
        If IsWeb AndAlso Not WebUID.HasValue Then
          item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return item
        End If
        If WebUID.HasValue Then
          Dim resultGetUser As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not resultGetUser.Success Then
            item.Finalise(CompositeUserName, Nothing, resultGetUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return item
          End If
          ' The user name comes from the first row of the user lookup; a failed lookup has already
          ' returned above with its error message.
          CompositeUserName = resultGetUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' Cycles each entry exactly once. The collection is a FIFO queue by default, so an entry
        ' is taken from the front and re-added at the back only while its expiry is still ahead.
        ' Bounding the loop by the starting Count stops re-added entries from being visited twice.
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
        Next
        ' Entries are checked newest expiry first, and the first one whose ClientInvoiceID exactly
        ' matches is reused, whether or not it was capped.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then Continue For
            item = cachedItem
            Exit For
          End If
          If GeneralHelpers.ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then
            item = cachedItem
            Exit For
          End If
        Next
        If item.MasterData Is Nothing Then
          ' The tick count becomes the entry's ID, which CacheExists looks up.
          item.CacheItemID = Date.Now.Ticks
          item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceQuery_List)
          item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceQuery_List)
          item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceQuery_List)
          Dim _Connection As New Connection
          Dim sqlCmd As SqlCommand
          Dim dataAdapter As New SqlDataAdapter
          Dim masterdata As New DataTable
          Dim startTicks As Long = Date.Now.Ticks
          item.Parameters = item.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()
            If Not _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(_Connection.ConnectionError)
            End If
            sqlCmd = New SqlCommand With {
            .Connection = _Connection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = item.QueryTimeout,
            .CommandText = item.ProcName
            }
            sqlCmd.Parameters.AddRange(item.SQLParameters.ToArray)
            dataAdapter.SelectCommand = sqlCmd
            masterdata.BeginLoadData()
            dataAdapter.Fill(masterdata)
            masterdata.EndLoadData()
            ' If MaxRows is 500 and the procedure returns 620 rows, only the first 500 are kept
            ' and IsMaxRows is set. When MaxRows is null the comparison yields Nothing, so no cap
            ' applies.
            If masterdata.Rows.Count > item.MaxRows Then
              item.IsMaxRows = True
              masterdata = masterdata.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
            End If
            item.MasterData = masterdata
            ' Only a successful fill reaches the cache; on an exception the item is finalised with
            ' the error and returned below without being stored.
            CacheItemList.Add(item)
            item.Finalise(CompositeUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As Microsoft.Data.SqlClient.SqlException
            item.Finalise(CompositeUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            item.Finalise(CompositeUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If _Connection IsNot Nothing Then _Connection.CloseConn()
            _Connection.Dispose()
            dataAdapter.Dispose()
          End Try
          If Not item.Success Then Return item
        End If
        If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
        ' Cache hits and fresh fetches alike pass through row-security filtering for WebUID.
        Return item.ApplyLinq(WebUID)
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

End Namespace
