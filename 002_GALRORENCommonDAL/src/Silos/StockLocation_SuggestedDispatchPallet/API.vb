' Serves the StockLocation_SuggestedDispatchPallet stored procedure through a per-instance,
' in-memory cache of CacheItem results, keyed on asset, dispatch order and stock cage location.
' Get first requires web callers to supply a WebUID and resolves it to a user name through the
' DBUser_DALSecurity lookup. It then purges expired entries and reuses an unexpired exact match if
' one exists. Otherwise it queries the database with the constructor's credentials, trims the rows
' to the configured limit and caches the result. APSV supplies the configuration, the activity
' time, and the hourglass and max-rows callbacks.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers


Namespace Silos.StockLocation_SuggestedDispatchPallet

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Private _CacheItemList As New BlockingCollection(Of CacheItem)

  Private _CacheName As String = "StockLocation_SuggestedDispatchPallet"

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
  ''' True only when exactly one cached item has this ID; zero matches and duplicate matches both
  ''' give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](Optional ByVal AssetID As Integer? = Nothing, Optional ByVal DispatchOrderID As Integer? = Nothing, Optional ByVal StockCageStockLocationID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

    Dim cItm As New CacheItem(AssetID, DispatchOrderID, StockCageStockLocationID)
    cItm.ProcName = "usp_GetStockLocation_SuggestedDispatchPallet"
    cItm.RootName = "StockLocation_SuggestedDispatchPallet"
    cItm.RootDisplayName = "StockLocation_SuggestedDispatchPallet"
    Dim usernameText As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      ' In web mode, a call without WebUID is finalised with the last Finalise flag set. It is
      ' returned before any cache or database work.
      If APSV.IsWeb AndAlso Not WebUID.HasValue Then
        cItm.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return cItm
      End If
      If WebUID.HasValue Then
        ' If the user lookup fails, its extended error message is copied onto this item, which is
        ' returned without being cached.
        Dim result As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not result.Success Then
          cItm.Finalise(usernameText, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return cItm
        End If
        ' Reads the composite user name from the first row, so a successful lookup is expected to
        ' return at least one row. The name is passed only to Finalise. WebUID is not part of the
        ' cache key, so different users share cached results.
        usernameText = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If
      ' Count is read once, so each starting item is taken once and put back only if it has not
      ' expired. A failed TryTake leaves item as Nothing, and AndAlso skips it.
      For i As Integer = 1 To CacheItemList.Count
        'delete all cache records where the expirty datetime has past
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next
      ' Newest expiry comes first, so the latest matching entry wins. Both branches require all
      ' three IDs to match and differ only in IsMaxRows.
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        'retrieve the most recent record which has not expired
        If item.IsMaxRows AndAlso
         ExactMatch(item.AssetID, AssetID) AndAlso
         ExactMatch(item.DispatchOrderID, DispatchOrderID) AndAlso
         ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) Then
          'we need an exact match on parameter values and for maxrows to be specified and be the maxrows value in the web.config or desktop.config
          cItm = item
          Exit For
        ElseIf Not item.IsMaxRows AndAlso
         ExactMatch(item.AssetID, AssetID) AndAlso
         ExactMatch(item.DispatchOrderID, DispatchOrderID) AndAlso
         ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) Then
          'we need an exact match on parameter values but with no maxrows specified
          cItm = item
          Exit For
        End If
      Next
      ' Only a cache miss reaches here, since cached items always receive MasterData before they
      ' are added.
      If cItm.MasterData Is Nothing Then
        ' The tick count at creation doubles as the ID that CacheExists looks up.
        cItm.CacheItemID = Date.Now.Ticks
        cItm.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedDispatchPallet)
        cItm.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedDispatchPallet)
        cItm.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedDispatchPallet)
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
          ' With MaxRows 200, for example, 250 rows are cut to the first 200 and flagged, while
          ' exactly 200 rows are kept whole.
          If dt.Rows.Count > cItm.MaxRows Then
            cItm.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CInt(cItm.MaxRows)).CopyToDataTable
          End If
          cItm.MasterData = dt
          ' Only a filled result is cached; an exception skips this Add.
          CacheItemList.Add(cItm)
          cItm.Finalise(usernameText, startSQLDateTime, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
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
        ' Failed items return here, before the max-rows callback.
        If Not cItm.Success Then Return cItm
      End If

      If cItm.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(cItm)
      End If
      Return cItm
    Finally
      ' Runs on every exit, including the early WebUID returns and cache hits.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


End Class

End Namespace
