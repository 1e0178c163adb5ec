Imports System.Linq
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.Asset_StockTakeSearch
''' <summary>
''' Runs usp_GetAsset_StockTakeSearch and keeps results in an in-memory list. Later calls with the
''' same location and search text reuse an entry until it expires.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Cache"
#Region "CacheControls"
#Region "Properties"
  ''' <summary>
  ''' list of caches hosted in the web server's memory
  ''' </summary>
  ''' <remarks>
  ''' populated by get operations
  ''' accessed directly by other operations that want to piggyback of the data 
  ''' already fetched without going to db (for performance)
  ''' </remarks>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  ''' <summary>
  ''' a convenient access to the cache name for this silo
  ''' </summary>
  Friend Property CacheName As String = "Asset_StockTakeSearch"

  ''' <summary>
  ''' indicates if a cache is loaded or not
  ''' </summary>
  ''' <notes>
  ''' used in the get operations and by dependent silos
  ''' </notes>
  ''' <param name="id">the cache's unique item id for this silo instance</param>
  ''' <remarks>
  ''' this specific to stocktake silo implementation here
  ''' </remarks>
  Public ReadOnly Property CacheExists(
    ByVal id As Long
  ) As Boolean
    Get
      ' Only exactly one entry with this id counts as loaded. Two entries sharing an id would
      ' return False.
      Return CacheItemList.Where(
        Function(item As CacheItem)
          Return item.CacheItemID = id
        End Function).Count = 1
    End Get
  End Property

#End Region

#End Region
#End Region

  ''' <summary>
  ''' class constructor - passing in dependencies to the class methods here
  ''' </summary>
    ''' <param name="appDbCredentials"></param>
  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  'the Get operation is used to get/populate the cache.
  'The executing code must check the version and decide whether to use the cache instead.
  'If the version is the same then the client copy can continue to be used, otherwise it should be replaced.
  Public Function [Get](
    Optional StocktakeStockLocationID As Integer? = Nothing,
    Optional DBSearchText As String = Nothing,
    Optional WebUID As Integer? = Nothing
    ) As CacheItem 'returns the cache item

#Region "Initialise"
    ' This new item is used when no cached entry matches. It carries the keys that the matching
    ' loop and the SQL parameters read.
    Dim cache As New CacheItem(StocktakeStockLocationID, DBSearchText) With {
      .ProcName = "usp_GetAsset_StockTakeSearch",
      .RootName = "Asset_StockTakeSearch", 'the returning dataset root name
      .RootDisplayName = "Asset_StockTakeSearch" 'the returning dataset root name
    }

    Dim compositeUserName As String = Nothing
    ' This is set before any early return, so even rejected calls count as activity.
    APSV.LastActivityDateTime = DateTime.Now

    Try
#End Region

#Region "WebUserCheck"
    ' On web, a call without a user id returns at once and never queries the database. The Finally
    ' block still invokes HideDALHourGlass.
    If APSV.IsWeb AndAlso WebUID Is Nothing Then
      cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
      Return cache
    End If

    If WebUID IsNot Nothing Then
      'get the security user name for this web session user id
      Dim uidCache As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
      If Not uidCache.Success Then
        cache.Finalise(compositeUserName, Nothing, uidCache.ExtendedErrorMessage)
        Return cache
      End If
      ' Reads the first row, so a successful user lookup must return at least one row.
      compositeUserName = uidCache.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
    End If
#End Region

#Region "ExpireCache"
      'expire cache items from the cache master list
      Dim expiryCheckTime As DateTime = DateTime.Now
      For takeIndex As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If Not CacheItemList.TryTake(item) Then Exit For
        If item.ExpiryDateTime > expiryCheckTime Then CacheItemList.Add(item) 'keep the unexpired item
      Next
#End Region

#Region "LookForMatch"
      'look for a match in the cache, a match on the foreign key
      'for composite keys, the key fields are in the order of the key (this is convention)
      'look for most recent dated matched cache first
      For Each itm As CacheItem In From item In CacheItemList
                                   Order By item.ExpiryDateTime Descending
      ' Entries are checked newest expiry first, and the first hit wins. Truncated entries need
      ' ExactMatch on both keys. Other entries compare search text with VB =, which treats Nothing
      ' and an empty string as equal.
      If itm.IsMaxRows Then
        If GeneralHelpers.ExactMatch(itm.StocktakeStockLocationID, StocktakeStockLocationID) AndAlso
          GeneralHelpers.ExactMatch(itm.DBSearchText, DBSearchText) Then
          cache = itm
          Exit For
        End If
      Else
        If GeneralHelpers.ExactMatch(itm.StocktakeStockLocationID, StocktakeStockLocationID) AndAlso
          itm.DBSearchText = DBSearchText Then
          cache = itm
          Exit For
        End If
      End If
    Next
#End Region

    'serve up the cache if one hasn't already been found (cache miss)
    If cache.MasterData Is Nothing Then

#Region "InitialiseRequest"
        'set the cache props
        cache.CacheItemID = DateTime.Now.Ticks 'this is unique id for the cache
        cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_StockTakeSearch)
        cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_StockTakeSearch)
        cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_StockTakeSearch)

      Dim conn As New Framework.Connection
      Dim sqlCmd As SqlClient.SqlCommand
      Dim da As New SqlClient.SqlDataAdapter
      Dim dt As New DataTable
      ' Passed to Finalise along with the end time for query timing.
      Dim startTicks As Long = DateTime.Now.Ticks 'for perf diags

      'set the params
      cache.Parameters = cache.SQLParameters
#End Region

      Try

#Region "ShowHourGlass"
        APSV.ShowDALHourGlass?.Invoke
#End Region

#Region "Fill"
        'get the database connection
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

          'set the command and parameters
          sqlCmd = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = cache.QueryTimeout,
            .CommandText = cache.ProcName
          }
        ' SQLParameters builds fresh objects here, so these are not the instances already stored
        ' in cache.Parameters.
        sqlCmd.Parameters.AddRange(cache.SQLParameters.ToArray)

        da.SelectCommand = sqlCmd
        ' Suspends constraint checks and index upkeep while Fill loads rows, then restores them.
        dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          'truncate the rows as per the API.MaxRows
          If dt.Rows.Count > cache.MaxRows Then
            ' For example, MaxRows 500 with 620 rows returned keeps the first 500 in procedure
            ' order and sets IsMaxRows. If MaxRows is zero or less, Take yields nothing,
            ' CopyToDataTable throws, and the Catch below reports it.
            cache.IsMaxRows = True 'indicates the result of the fill was to give more than can be given to the consumer
            dt = dt.AsEnumerable.Take(cache.MaxRows).CopyToDataTable
          End If

        cache.MasterData = dt
        ' Only a completed fill is added to the list, so failed queries are never cached.
        CacheItemList.Add(cache)
        cache.Finalise(compositeUserName, startTicks)

        Catch sqlex As SqlClient.SqlException
          ' SqlException must be caught before Exception, or it would be reported in the general
          ' slot.
          cache.Finalise(compositeUserName, startTicks, Nothing, Nothing, sqlex)
        Catch ex As Exception
          cache.Finalise(compositeUserName, startTicks, Nothing, ex)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          da.Dispose()
        End Try

#End Region

#Region "Raise_DALHouseGlass"
        ' A failed fetch returns here, before the max-rows handler runs.
        If Not cache.Success Then Return cache
#End Region
      End If

#Region "Raise_DALHouseGlass"
      ' This also runs on cache hits, so a truncated entry raises the handler every time it is
      ' served.
      If cache.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cache)
#End Region

      Return cache

    Finally
#Region "HideHourGlass"
      ' Runs on every exit, including early returns where ShowDALHourGlass was never invoked.
      APSV.HideDALHourGlass?.Invoke
#End Region
    End Try
  End Function
  End Class
End Namespace
