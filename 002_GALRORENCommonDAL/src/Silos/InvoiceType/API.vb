Imports GALROREN.Common.Helpers

Namespace Silos.InvoiceType
Public Class API
#Region "Private Variables"
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
#End Region

#Region "Properties"
  Friend Property CacheItemList() As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "InvoiceType"
  ''' <summary>
  ''' True only when exactly one cached entry has this ID, which is the DateTime.Now.Ticks value
  ''' stamped on an entry when it is fetched.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property
#End Region

#Region "Constructor"
  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Methods"

#Region "Get"
  ''' <summary>
  ''' Returns a filtered copy of cached or freshly fetched invoice types. Omitted flags default to
  ''' False, which means no filter on that flag.
  ''' </summary>
  Public Function [Get](Optional ByVal IsDebitOrCredit As Boolean = Nothing,
                        Optional ByVal IsNotDebitOrCredit As Boolean = Nothing,
                        Optional ByVal WebUID As Integer? = Nothing) As CacheItem

    Dim item = New CacheItem(IsDebitOrCredit,
                             IsNotDebitOrCredit)
    item.ProcName = "usp_GetInvoiceType"
    item.RootName = "InvoiceType"
    item.RootDisplayName = "InvoiceType"

    Dim compositeUsername As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now

    Try
      ' In web mode a missing WebUID ends the call before any cache or database work, finalising
      ' with the last argument True; the outer Finally still hides the hourglass.
      If APSV.IsWeb AndAlso WebUID Is Nothing Then
        item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return item
      End If

      If WebUID IsNot Nothing Then
        'Get username
        Dim userItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

        ' A failed user lookup returns the item carrying that lookup's error message, and no query
        ' is run.
        If userItem.Success = False Then
          item.Finalise(compositeUsername, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
          Return item
        Else
          ' The name comes from the first row of the user result. It stays Nothing when no WebUID
          ' is given.
          compositeUsername = userItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      'Delete expired items
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        ' The count is read once, so each entry is taken once. Expired entries are not put back,
        ' and live ones return to the end of the default FIFO queue.
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
      Next

      'Find best match to queried parameters where condition match or no condition, order by descending expiry to get latest first.
      For Each matchItem In CacheItemList.OrderByDescending(Function(innerItem) innerItem.ExpiryDateTime)
        ' A truncated entry lacks rows, so it is reused only when both flags match exactly.
        If matchItem.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(matchItem.IsDebitOrCredit, IsDebitOrCredit) OrElse
          Not GeneralHelpers.ExactMatch(matchItem.IsNotDebitOrCredit, IsNotDebitOrCredit) Then
            Continue For
          Else
            item = matchItem
            Exit For
          End If
        End If

        ' A False flag on a cached entry means it was not filtered on that flag, so it can serve
        ' either request value. For example, a (False, False) entry serves a (True, False)
        ' request, while a (True, False) entry cannot serve (False, False).
        If (matchItem.IsDebitOrCredit = False OrElse matchItem.IsDebitOrCredit = IsDebitOrCredit) AndAlso
          (matchItem.IsNotDebitOrCredit = False OrElse matchItem.IsNotDebitOrCredit = IsNotDebitOrCredit) Then
          item = matchItem
          Exit For
        End If
      Next

      ' No MasterData means nothing matched, since a newly built item starts without it.
      If item.MasterData Is Nothing Then
        'Cache item not found so cache missing
        item.CacheItemID = DateTime.Now.Ticks
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetInvoiceType)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetInvoiceType)
        item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetInvoiceType)

        Dim conn As New Framework.Connection()
        Dim sqlcmd As Microsoft.Data.SqlClient.SqlCommand
        Dim sqlda As New Microsoft.Data.SqlClient.SqlDataAdapter()
        Dim sqldt As New DataTable
        Dim startTicks As Long = DateTime.Now.Ticks

        'Create parameters for query
        item.Parameters = item.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(conn.ConnectionError)

          sqlcmd = New Microsoft.Data.SqlClient.SqlCommand With
          {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = item.QueryTimeout,
            .CommandText = item.ProcName
          }
          sqlcmd.Parameters.AddRange(item.SQLParameters.ToArray)
          sqlda.SelectCommand = sqlcmd

          sqldt.BeginLoadData()
          sqlda.Fill(sqldt)
          sqldt.EndLoadData()

          ' Keeps at most MaxRows rows and flags the entry. For example, a limit of 200 with 250
          ' fetched rows keeps 200.
          If sqldt.Rows.Count > item.MaxRows Then
            item.IsMaxRows = True
            sqldt = sqldt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
          End If

          item.MasterData = sqldt
          ' Reached only after a successful fill, so failed queries are never added to the cache.
          CacheItemList.Add(item)
          item.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
        Catch ex As Microsoft.Data.SqlClient.SqlException
          item.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          item.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
        Finally
          conn?.CloseConn()
          conn.Dispose()
          sqlda.Dispose()
        End Try

        If Not item.Success Then
          Return item
        End If
      End If

      If item.IsMaxRows Then
        ' Lets the host react to a truncated result, whether it came from the cache or a new
        ' query.
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If

      ' Filtering yields a new item and table, so the cached entry's data is never handed out.
      Return item.ApplyLinq(IsDebitOrCredit,
                            IsNotDebitOrCredit)

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

#End Region

End Class
End Namespace
