' Serves the StockLocation_StockTakeSearch stored procedure through a per-instance, in-memory
' cache of results. Get first purges expired CacheItem entries from the shared BlockingCollection.
' It then looks for an unexpired entry whose three search values match the request. Only when none
' is found does it open a connection with the credentials given to the constructor, fill a
' DataTable, trim it to the configured row limit and add the new item to the cache. The
' application-wide APSV object supplies the timeouts, expiry and row limits, the activity time,
' and the hourglass and max-rows callbacks.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers


Namespace Silos.StockLocation_StockTakeSearch

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Private _CacheItemList As New BlockingCollection(Of CacheItem)

  Private _CacheName As String = "StockLocation_StockTakeSearch"

  Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

    _appDbCredentials = appDbCredentials

  End Sub

  Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
    Set(ByVal value As BlockingCollection(Of CacheItem))
      _CacheItemList = value
    End Set
    Get
      Return _CacheItemList
    End Get
  End Property

  Friend Property CacheName() As String
    Set(ByVal value As String)
      _CacheName = value
    End Set
    Get
      Return _CacheName
    End Get
  End Property

  ''' <summary>
  ''' True only when exactly one cached item carries this ID; no match and duplicate IDs both give
  ''' False. Because it is the default property, it can be read as api(id).
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](Optional ByVal ParentHandlingUnitStockLocationName As String = Nothing, Optional ByVal StockLocationName As String = Nothing, Optional ByVal StocktakeStockLocationID As Integer? = Nothing) As CacheItem

    Dim cItm As New CacheItem(ParentHandlingUnitStockLocationName, StockLocationName,
                              StocktakeStockLocationID)
    cItm.ProcName = "usp_GetStockLocation_StockTakeSearch"
    cItm.RootName = "StockLocation_StockTakeSearch"
    cItm.RootDisplayName = "StockLocation_StockTakeSearch"
    Dim usernameText As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      ' Count is read once, so each item present at the start is taken once and re-added only if
      ' its expiry is still in the future. With the collection's default queue ordering, this
      ' cycles through the whole list once. A failed TryTake leaves item as Nothing, and AndAlso
      ' stops before reading it.
      For i As Integer = 1 To CacheItemList.Count
        'delete all cache records where the expirty datetime has past
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next
      ' Sorting by expiry, latest first, means the newest matching entry wins. The second branch
      ' compares the two names with VB string equality, under which Nothing and an empty string
      ' count as equal.
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        'retrieve the most recent record which has not expired
        If item.IsMaxRows AndAlso
         ExactMatch(item.ParentHandlingUnitStockLocationName, ParentHandlingUnitStockLocationName) AndAlso
         ExactMatch(item.StockLocationName, StockLocationName) AndAlso
         ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) Then
          'we need an exact match on parameter values and for maxrows to be specified and be the maxrows value in the web.config or desktop.config
          cItm = item
          Exit For
        ElseIf Not item.IsMaxRows AndAlso
         item.ParentHandlingUnitStockLocationName = ParentHandlingUnitStockLocationName AndAlso
         item.StockLocationName = StockLocationName AndAlso
         ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) Then
          'we need an exact match on parameter values but with no maxrows specified
          cItm = item
          Exit For
        End If
      Next
      ' MasterData is still Nothing only for the freshly built item, because cached items get
      ' MasterData before they are added, so this block runs only on a cache miss.
      If cItm.MasterData Is Nothing Then
        ' The tick count at creation doubles as the ID that CacheExists looks up.
        cItm.CacheItemID = Date.Now.Ticks
        cItm.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockTakeSearch)
        cItm.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockTakeSearch)
        cItm.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockTakeSearch)
        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim adp As New SqlDataAdapter
        Dim dt As New DataTable
        Dim startSQLDateTime As Long = Date.Now.Ticks
        'build the parameter list 
        cItm.Parameters = cItm.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlCommand
          cmd.Connection = conn.Conn
          cmd.CommandType = Data.CommandType.StoredProcedure
          cmd.CommandTimeout = cItm.QueryTimeout
          cmd.CommandText = cItm.ProcName
          cmd.Parameters.AddRange(cItm.SQLParameters.ToArray)
          adp.SelectCommand = cmd
          dt.BeginLoadData()
          adp.Fill(dt)
          dt.EndLoadData()
          ' With MaxRows 500, for example, 501 returned rows set IsMaxRows and keep the first 500,
          ' while exactly 500 rows pass untouched.
          If dt.Rows.Count > cItm.MaxRows Then
            cItm.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CInt(cItm.MaxRows)).CopyToDataTable
          End If
          cItm.MasterData = dt
          ' Only a successfully filled item reaches the cache; any exception skips this Add, so
          ' failures are never served from the cache.
          CacheItemList.Add(cItm)
          cItm.Finalise(usernameText, startSQLDateTime, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          ' SQL errors and other exceptions go to different Finalise arguments.
          cItm.Finalise(usernameText, startSQLDateTime, Nothing, Nothing, ex, False)
        Catch ex As Exception
          cItm.Finalise(usernameText, startSQLDateTime, Nothing, ex, Nothing, False)
        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          adp.Dispose()
        End Try
        ' Success is read after Finalise, and a failed item returns here without triggering the
        ' max-rows callback.
        If Not cItm.Success Then Return cItm
      End If

      If cItm.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(cItm)
      End If
      Return cItm
    Finally
      ' Runs on every exit, including cache hits, where this call never showed the hourglass.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


End Class

End Namespace
