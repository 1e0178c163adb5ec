' Returns the pre-check-in item summary list for an optional added-from/added-to date range. It
' reuses an unexpired cached result for the same dates, and otherwise runs a stored procedure and
' caches what it returns. Get first rebuilds the shared BlockingCollection without expired
' entries, then looks for a match, and only on a miss opens a connection, fills a DataTable, trims
' it to MaxRows and adds the item. The hide-hourglass callback runs on every exit from Get, but
' the show callback runs only when the database is queried. The max-rows callback fires for any
' truncated result, whether fresh or cached.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetPreCheckInItem_SummaryList
Public Class API

  ''' <summary>
  ''' Used only to open a new connection on each cache miss.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ' constructor
  Public Sub New(appDbCredentials As AppDBCredentials)
    MyBase.New()
    _appDbCredentials = appDbCredentials
  End Sub

#Region " Internal Cache Properties "

  ''' <summary>
  ''' Shared by every Get call on this instance; only items whose query succeeded are added to it.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "AssetPreCheckInItem_SummaryList"

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one entry has this id, so no entry or a duplicate id both give
      ' False.
      Return (From item As CacheItem In (Me.CacheItemList) Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Get "

  ''' <summary>
  ''' Item starts with no MasterData, so unless a cached entry replaces it, the database branch
  ''' below runs.
  ''' </summary>
  Public Function [Get](Optional AddedFromDate As Date? = Nothing, Optional AddedToDate As Date? = Nothing) As CacheItem

    Dim Item As New CacheItem(AddedFromDate, AddedToDate)
    Item.ProcName = "usp_GetAssetPreCheckInItem_SummaryList"
    Item.RootName = "AssetPreCheckInItem_SummaryList"
    Item.RootDisplayName = "AssetPreCheckInItem_SummaryList"

    ' Passed as the search text to every Finalise call.
    Const SearchText As String = Nothing
    ' Stamped on every call, including cache hits.
    APSV.LastActivityDateTime = Date.Now

    Try

      ' The upper bound is read once, so each entry is taken once; unexpired ones go back to the
      ' end of the collection's default FIFO queue, while expired ones are dropped.
      For i As Integer = 1 To Me.CacheItemList.Count
        Dim CacheItem As CacheItem = Nothing
        If Me.CacheItemList.TryTake(CacheItem) AndAlso CacheItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(CacheItem)
      Next

      ' Newest expiry first, so the most recently cached match wins; both branches apply the same
      ' date test, so truncated and complete entries are matched alike.
      For Each CacheItem As CacheItem In (From ci As CacheItem In Me.CacheItemList Order By ci.ExpiryDateTime Descending)
        If CacheItem.IsMaxRows Then
          If GeneralHelpers.ExactMatch(CacheItem.AddedFromDate, AddedFromDate) AndAlso GeneralHelpers.ExactMatch(CacheItem.AddedToDate, AddedToDate) Then
            Item = CacheItem
            Exit For
          End If
        Else
          If GeneralHelpers.ExactMatch(CacheItem.AddedFromDate, AddedFromDate) AndAlso GeneralHelpers.ExactMatch(CacheItem.AddedToDate, AddedToDate) Then
            Item = CacheItem
            Exit For
          End If
        End If
      Next

      ' Still Nothing only when no cached entry matched both dates.
      If Item.MasterData Is Nothing Then

        ' call db
        Item.CacheItemID = Date.Now.Ticks
        ' Timeout, cache lifetime and row cap are looked up per stored procedure for each fresh
        ' query.
        Item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_SummaryList)
        Item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_SummaryList)
        Item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_SummaryList)

        Dim DBConn As New Connection
        Dim da As New SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dt As DataTable = New DataTable
        Dim ts As Long
        ' Captured before the query and handed to Finalise on every outcome.
        ts = Date.Now.Ticks

        ' define params
        Item.Parameters = Item.SQLParameters

        Try

          ' display hourglass
          APSV.ShowDALHourGlass?.Invoke()

          ' A failed open becomes an exception so the general handler records it through Finalise.
          If DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(DBConn.ConnectionError)
          End If

          cmd = New SqlCommand
          cmd.Connection = DBConn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Item.QueryTimeout
          cmd.CommandText = Item.ProcName
          ' SQLParameters builds a new list on each read.
          cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
          da.SelectCommand = cmd
          ' Suspends notifications and constraint checks while the adapter loads rows.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' MaxRows Section
          Dim rowCount As Integer = dt.Rows.Count
          ' With MaxRows 500, 501 rows sets IsMaxRows and keeps the first 500, while exactly 500
          ' rows is not flagged; if MaxRows is 0 and rows come back, CopyToDataTable throws on the
          ' empty sequence and the general handler records it.
          If (rowCount > Item.MaxRows) Then

            ' we got the maxrows
            Item.IsMaxRows = True

            Dim resultReturned = (From row As DataRow In dt.AsEnumerable Take Item.MaxRows)
            dt = resultReturned.CopyToDataTable()

          End If
          Item.MasterData = dt
          ' Cached before Finalise; the failure paths never reach this line, so failed results are
          ' not cached.
          Me.CacheItemList.Add(Item)
          Item.Finalise(SearchText, ts)


        Catch ex As SqlException

          ' we want only Principle messages rather then page aware messages
          Item.Finalise(SearchText, ts, Nothing, Nothing, ex)


        Catch ex As Exception

          ' we want only Principle messages rather then page aware messages
          Item.Finalise(SearchText, ts, Nothing, ex)


        Finally

          If DBConn IsNot Nothing Then DBConn.CloseConn()
          DBConn.Dispose()
          da.Dispose()

        End Try

        ' A failed item is returned at once, so the max-rows callback does not fire.
        If Not Item.Success Then
          Return (Item)
        End If

      End If

      ' Also fires for cache hits that were truncated when they were first loaded.
      If Item.IsMaxRows Then
        ' need to let the UI know
        APSV.HandleDALIsMaxRows?.Invoke(Item)
      End If

      Return (Item)

    Finally
      ' hide hourglass
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class
End Namespace
