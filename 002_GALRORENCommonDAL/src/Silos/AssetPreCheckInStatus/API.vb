' Returns the list of pre-check-in statuses, which takes no parameters. Any unexpired cached
' result is reused, and otherwise a stored procedure is run and its result is cached. Get first
' rebuilds the shared BlockingCollection without expired entries, then takes the entry that
' expires last. Only when none exists does it open a connection, fill and cap a DataTable, and add
' the item to the cache. The hourglass and max-rows callbacks behave as in the summary-list API:
' hide runs on every exit, while show runs only for a database query.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetPreCheckInStatus
Public Class API

  ''' <summary>
  ''' Used only when the cache holds no live entry.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ' constructor
  Public Sub New(appDbCredentials As AppDBCredentials)
    MyBase.New()
    _appDbCredentials = appDbCredentials
  End Sub

#Region " Internal Cache Properties "

  ''' <summary>
  ''' Holds successfully loaded results; each Get call reuses one entry at most.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "AssetPreCheckInStatus"

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' False both for a missing id and for an id held by more than one entry.
      Return (From item As CacheItem In (Me.CacheItemList) Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Get "

  Public Function [Get]() As CacheItem

    Dim Item As New CacheItem
    Item.ProcName = "usp_GetAssetPreCheckInStatus"
    Item.RootName = "AssetPreCheckInStatus"
    Item.RootDisplayName = "AssetPreCheckInStatus"

    ' Nothing, passed to each Finalise call.
    Const SearchText As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try

      ' The bound is fixed at the starting count, so each entry is checked once and only the
      ' unexpired ones are put back.
      For i As Integer = 1 To Me.CacheItemList.Count
        Dim CacheItem As CacheItem = Nothing
        If Me.CacheItemList.TryTake(CacheItem) AndAlso CacheItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(CacheItem)
      Next

      ' With no parameters, any live entry qualifies, and the one that expires last is chosen.
      For Each CacheItem As CacheItem In (From ci As CacheItem In Me.CacheItemList Order By ci.ExpiryDateTime Descending)
        Item = CacheItem
        Exit For
      Next

      ' True only when the cache was empty after pruning.
      If Item.MasterData Is Nothing Then

        ' call db
        Item.CacheItemID = Date.Now.Ticks
        Item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckInStatus)
        Item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckInStatus)
        Item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckInStatus)

        Dim DBConn As New Connection
        Dim da As New SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dt As DataTable = New DataTable
        Dim ts As Long
        ' Start time handed to Finalise on success and on failure.
        ts = Date.Now.Ticks

        ' define params
        Item.Parameters = Item.SQLParameters

        Try

          ' display hourglass
          APSV.ShowDALHourGlass?.Invoke()

          If DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(DBConn.ConnectionError)
          End If

          cmd = New SqlCommand
          cmd.Connection = DBConn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Item.QueryTimeout
          cmd.CommandText = Item.ProcName
          ' Adds nothing, since this procedure's parameter list is empty.
          cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' MaxRows Section
          Dim rowCount As Integer = dt.Rows.Count
          ' The row cap applies here too; a result over MaxRows is cut to its first MaxRows rows
          ' and flagged.
          If (rowCount > Item.MaxRows) Then

            ' we got the maxrows
            Item.IsMaxRows = True

            Dim resultReturned = (From row As DataRow In dt.AsEnumerable Take Item.MaxRows)
            dt = resultReturned.CopyToDataTable()

          End If
          Item.MasterData = dt
          ' Only reached on success, so errors leave the cache unchanged.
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

        ' On failure, the caller gets the item without the max-rows notice.
        If Not Item.Success Then
          Return (Item)
        End If

      End If

      ' Truncated cached entries trigger the notice on every later hit.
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
