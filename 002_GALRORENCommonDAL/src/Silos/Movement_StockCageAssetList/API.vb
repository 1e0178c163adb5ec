' Serves the stock cage asset movement list from an in-memory cache, and loads it from a stored
' procedure when no live entry matches the location filter. Get first sweeps expired entries out
' of CacheItemList, then searches the remaining entries, newest expiry first, for an exact filter
' match. Only on a miss does it open a connection with the credentials given to the constructor,
' fill a DataTable and add the new entry to the shared list. Timeout, expiry and row cap come from
' APSV.DataLayer, and the APSV hourglass and max-rows callbacks surround and follow the work.
Option Strict On
Option Explicit On
Option Infer On

Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Enums.DRGWEBEnums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Exceptions
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Namespace Silos.Movement_StockCageAssetList

Public Class API

#Region " Internal Properties "

  ''' <summary>
  ''' Supplies server, database, user name and password for each connection that Get opens; it is
  ''' set once, by the constructor.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Holds every entry loaded by Get on this instance until a later sweep finds it expired.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "Movement_StockCageAssetList"

#End Region

#Region " Cache Methods "

  ''' <summary>
  ''' Determines whether the cache contains a cacheItem with the specified ID
  ''' </summary>
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one entry carries the ID, so both zero matches and duplicate IDs
      ' give False.
      Return (From item As CacheItem In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Creates a new instance of the <see cref="API"/> class.
  ''' </summary>
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Get Methods "

  ''' <summary>
  ''' Gets the movement stock cage asset list data table from the data layer
  ''' </summary>
  Public Function [Get](
                  Optional ByVal FilterStockCageStockLocationID As System.Nullable(Of Integer) = Nothing) As CacheItem
    Dim CacheItem As New CacheItem(FilterStockCageStockLocationID)
    CacheItem.ProcName = "usp_GetMovement_StockCageAssetList"
    CacheItem.RootName = "Movement_StockCageAssetList"
    CacheItem.RootDisplayName = "Movement_StockCageAssetList"
    Dim DataConversionError As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now
    Try
      ' Cycles each entry once: with the default queue ordering, TryTake removes from the front
      ' and Add re-appends at the back, so an entry whose ExpiryDateTime has passed is simply not
      ' put back. The count is read once, before the loop starts.
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next
      ' Newest expiry first, so the most recently loaded matching entry wins; both branches
      ' require an exact match on the location filter.
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If cachedItem.IsMaxRows Then
          If ExactMatch(cachedItem.FilterStockCageStockLocationID, FilterStockCageStockLocationID) Then
            CacheItem = cachedItem
            Exit For
          End If
        Else
          If ExactMatch(cachedItem.FilterStockCageStockLocationID, FilterStockCageStockLocationID) Then
            CacheItem = cachedItem
            Exit For
          End If
        End If
      Next
      ' MasterData is still Nothing only when no cached entry was picked, so this block runs on a
      ' cache miss.
      If CacheItem.MasterData Is Nothing Then
        CacheItem.CacheItemID = DateTime.Now.Ticks
        CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_StockCageAssetList)
        CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_StockCageAssetList)
        CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_StockCageAssetList)
        Dim c As New Connection
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        ' A separate tick reading that is handed to Finalise and is distinct from CacheItemID.
        Dim id As Long = DateTime.Now.Ticks
        CacheItem.Parameters = CacheItem.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          If c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(c.ConnectionError)
          End If
          Dim command As New SqlCommand With {
            .Connection = c.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = CacheItem.QueryTimeout,
            .CommandText = CacheItem.ProcName
          }
          command.Parameters.AddRange(CacheItem.SQLParameters.ToArray())
          da.SelectCommand = command
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          Dim RowCount As Integer = dt.Rows.Count
          ' Truncates and flags oversize results: with MaxRows 1000 and 1200 rows returned, the
          ' first 1000 rows are kept and IsMaxRows is set. A MaxRows of Nothing makes the
          ' comparison Nothing, so no truncation happens.
          If RowCount > CacheItem.MaxRows Then
            CacheItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
          End If
          CacheItem.MasterData = dt
          ' The entry joins the shared cache before Finalise runs, so later Get calls can reuse
          ' it.
          CacheItemList.Add(CacheItem)
          CacheItem.Finalise(DataConversionError, id, Nothing, Nothing, Nothing, False)
        Catch sqlError As SqlException
          ' SQL failures and other failures go to Finalise in separate argument positions.
          CacheItem.Finalise(DataConversionError, id, Nothing, Nothing, sqlError, False)
        Catch dalError As Exception
          CacheItem.Finalise(DataConversionError, id, Nothing, dalError, Nothing, False)
        Finally
          If c Is Nothing = False Then
            c.CloseConn()
          End If
          c.Dispose()
          da.Dispose()
        End Try
        ' A failed load returns here without the max-rows callback; the outer Finally still hides
        ' the hourglass.
        If CacheItem.Success = False Then Return CacheItem
      End If
      ' Also runs for cache hits, so a truncated entry raises the max-rows callback on every Get
      ' that returns it.
      If CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
      Return CacheItem
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class

End Namespace
