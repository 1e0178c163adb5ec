' Serves client-invoice search results from usp_GetClientInvoice_Search through a per-instance
' cache. Get drops expired items from CacheItemList and then looks for a cached item that can
' answer the request. Only when none is found does it run the procedure, trim the rows to MaxRows
' and add the result to the cache. Every result leaves through CacheItem.ApplyLinq, which narrows
' the cached rows to the requested ClientID and ClientInvoiceID in a new table, so the cached
' table itself is never returned.
Imports GALROREN.Common.DAL.Silos.ClientInvoice_Search
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_Search

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientInvoice_Search"

    ''' <summary>
    ''' True only when exactly one item has the ID, so two items sharing an ID would read as False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Function [Get](Optional DBSearchText As String = Nothing, Optional ClientID As Integer? = Nothing, Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

      Dim errMsg As String = Nothing
      Dim result As New CacheItem(DBSearchText, ClientID, ClientInvoiceID)
      result.ProcName = "usp_GetClientInvoice_Search"
      result.RootName = "ClientInvoice_Search"
      result.RootDisplayName = "ClientInvoice_Search"

      APSV.LastActivityDateTime = DateTime.Now

      Try

        'Clear the expired items
        Dim rmvItem As CacheItem
        ' The loop bound is read once, so each item present at the start is taken once and put
        ' back only if it has not expired. For example, three items with one expired leave two. A
        ' failed TryTake under concurrent use simply skips that turn.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(rmvItem) AndAlso rmvItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(rmvItem)
        Next

        Dim cacheItem As CacheItem
        ' Items with the latest expiry are checked first, so the most recently cached match wins.
        For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A max-rows item holds only part of its result, so it is reused only when all three
          ' arguments match exactly.
          If cacheItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cacheItem.DBSearchText, DBSearchText) AndAlso
               GeneralHelpers.ExactMatch(cacheItem.ClientID, ClientID) AndAlso
               GeneralHelpers.ExactMatch(cacheItem.ClientInvoiceID, ClientInvoiceID) Then
              'Set the item to a max rows cached item
              result = cacheItem
              'Stop searching, we have either found the cache item, or one has not yet been created
              Exit For
            End If
          Else
            ' A full item cached with ClientID or ClientInvoiceID as Nothing holds rows for every
            ' value of that field, so it can serve any value. For example, an item for ("abc",
            ' Nothing, Nothing) answers ("abc", 5, Nothing), and ApplyLinq then keeps only client
            ' 5.
            If cacheItem.DBSearchText = DBSearchText Then
              If cacheItem.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.ClientID, ClientID) Then
                If cacheItem.ClientInvoiceID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItem.ClientInvoiceID, ClientInvoiceID) Then
                  'Set the item to an existing cached item
                  result = cacheItem
                  'Stop searching, we have either found the cache item, or one has not yet been created
                  Exit For
                End If
              End If
            End If
          End If
        Next

        ' MasterData is still Nothing only when the loop found no match, because cached items
        ' always have MasterData set before they are added.
        If result.MasterData Is Nothing Then 'Then call proc

          ' The current tick count serves as a practically unique ID for the new cache item.
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice_Search)
          result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice_Search)
          result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice_Search)

          Dim conn As New Connection
          Dim SQLStartTimeTicks As Long
          Dim SQLcmd As SqlCommand
          Dim SQLadapter As New SqlDataAdapter
          Dim dt As New DataTable

          SQLStartTimeTicks = DateTime.Now.Ticks
          result.Parameters = result.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            SQLcmd = New SqlCommand With
              {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = result.QueryTimeout,
                .CommandText = result.ProcName
              }
            SQLcmd.Parameters.AddRange(result.SQLParameters.ToArray)

            SQLadapter.SelectCommand = SQLcmd
            dt.BeginLoadData()
            SQLadapter.Fill(dt)
            dt.EndLoadData()

            'Check for max rows
            If dt.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If

            result.MasterData = dt
            ' The item is cached only after Fill succeeds, so a failed query leaves no entry
            ' behind.
            CacheItemList.Add(result)
            result.Finalise(errMsg, SQLStartTimeTicks)

          Catch ex As SqlException
            ' SQL errors and other errors are passed to Finalise in different argument positions.
            result.Finalise(errMsg, SQLStartTimeTicks, , , ex)
          Catch ex As Exception
            result.Finalise(errMsg, SQLStartTimeTicks, , ex)
          Finally
            If Not conn Is Nothing Then conn.CloseConn()
            conn.Dispose()
            SQLadapter.Dispose()
          End Try

          ' A failed query returns the unfiltered, uncached item. The outer Finally still hides
          ' the hourglass.
          If Not result.Success Then
            Return result
          End If

        End If

        ' The max-rows handler fires for both fresh and cached truncated results.
        If result.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(result)
        End If

        Return result.ApplyLinq(ClientID, ClientInvoiceID)

      Finally
        ' Runs on every exit path, including the early return and exceptions.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Holds the three search arguments along with the base cache data, and turns them into procedure
  ''' parameters.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Overloads Property DBSearchText As String
    Public Property ClientID As Integer?
    Public Property ClientInvoiceID As Integer?

    ''' <summary>
    ''' Builds a new parameter list on each read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
          ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
          ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
          }

        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Sub New()
      'Do Nothing
    End Sub

    Sub New(DBSearchText As String, ClientID As Integer?, ClientInvoiceID As Integer?)
      Me.DBSearchText = DBSearchText
      Me.ClientID = ClientID
      Me.ClientInvoiceID = ClientInvoiceID
    End Sub

    ''' <summary>
    ''' The copy takes the request's ClientID and ClientInvoiceID rather than the cached item's, so
    ''' the filter narrows a broader cached result to what was asked for. The expiry, ID and
    ''' max-rows flag carry over from the cached item.
    ''' </summary>
    Function ApplyLinq(ClientID As Integer?, ClientInvoiceID As Integer?) As CacheItem
      Dim item As New CacheItem(Me.DBSearchText, Me.ClientID, Me.ClientInvoiceID) With
        {
          .ClientID = ClientID,
          .ClientInvoiceID = ClientInvoiceID,
          .CacheItemID = Me.CacheItemID,
          .CacheExpiryMins = Me.CacheExpiryMins,
          .ExpiryDateTime = Me.ExpiryDateTime,
          .ProcName = Me.ProcName,
          .RootName = Me.RootName,
          .RootDisplayName = Me.RootDisplayName,
          .IsMaxRows = Me.IsMaxRows
        }

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A Nothing filter value accepts every row for that field.
          rows = Me.MasterData.AsEnumerable.Where(Function(row)
                                                    'Apply LINQ Filtering
                                                    Return If(item.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = item.ClientID) AndAlso
                                                           If(item.ClientInvoiceID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTINVOICEID) = item.ClientInvoiceID)
                                                  End Function).Select(Function(row) row).ToList()
        Catch ex As Exception
          ' Wraps failures such as a missing column or a value that cannot be read as Integer?,
          ' naming the silo.
          Throw New Exception("Linq filtering exception for ClientInvoice_Search", ex)
        End Try

        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          item.MasterData = rows.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so when no rows match, Clone returns an
          ' empty table with the same columns.
          item.MasterData = MasterData.Clone
        End If
      Else
        item.MasterData = MasterData.Copy
      End If

      Return item
    End Function

  End Class

End Namespace
