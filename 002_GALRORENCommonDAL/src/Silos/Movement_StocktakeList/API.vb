' Serves the stocktake movement list from an in-memory cache keyed on stocktake and stock
' location, and falls back to a stored procedure on a miss. Get sweeps out expired entries, looks
' for a reusable entry newest expiry first, and loads and caches a new DataTable when none fits.
' It then passes the chosen entry through CacheItem.ApplyLinq, so the caller receives a copy
' narrowed to the requested location. An entry loaded without a location can therefore answer
' later requests for any single location of the same stocktake.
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
Namespace Silos.Movement_StocktakeList

Public Class API

#Region " Internal Properties "

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "Movement_StocktakeList"

#End Region

#Region " Cache Methods "

  ''' <summary>
  ''' Determines whether the cache contains a cacheItem with the specified ID
  ''' </summary>
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one entry carries the ID; zero matches and duplicates both give
      ' False.
      Return (From item As CacheItem In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Get Methods "

  ''' <summary>
  ''' Gets the movement stocktake list data table from the data layer
  ''' </summary>
  Public Function [Get](
   Optional ByVal StocktakeID As System.Nullable(Of Integer) = Nothing,
 Optional ByVal StocktakeStockLocationID As System.Nullable(Of Integer) = Nothing) As CacheItem
    Dim CacheItem As New CacheItem(StocktakeID, StocktakeStockLocationID)
    CacheItem.ProcName = "usp_GetMovement_StocktakeList"
    CacheItem.RootName = "Movement_StocktakeList"
    CacheItem.RootDisplayName = "Movement_StocktakeList"
    Dim DataConversionError As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now
    Try
      ' Each entry is taken once from the front and re-added at the back only if it has not
      ' expired; the count is fixed when the loop starts.
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A truncated entry can't be narrowed further without risking missing rows, so it is
        ' reused only when both keys match exactly.
        If cachedItem.IsMaxRows Then
          If ExactMatch(cachedItem.StocktakeID, StocktakeID) AndAlso
             ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then
            CacheItem = cachedItem
            Exit For
          End If
        Else
          If ExactMatch(cachedItem.StocktakeID, StocktakeID) Then
            ' An untruncated entry loaded with no location holds every location of the stocktake.
            ' For example, a cached (5, Nothing) entry serves a request for (5, 12), and ApplyLinq
            ' then keeps only the location 12 rows.
            If cachedItem.StocktakeStockLocationID Is Nothing OrElse
                ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) = True Then
              CacheItem = cachedItem
              Exit For
            End If
          End If
        End If
      Next
      ' Reached with MasterData still Nothing only when no cached entry was selected.
      If CacheItem.MasterData Is Nothing Then
        CacheItem.CacheItemID = DateTime.Now.Ticks
        CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_StocktakeList)
        CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_StocktakeList)
        CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_StocktakeList)
        Dim c As New Connection
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim id As Long = DateTime.Now.Ticks
        ' Both keys go to the procedure, so a miss for (5, 12) caches an entry under those exact
        ' keys.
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
          ' With MaxRows 1000 and 1500 rows returned, only the first 1000 are kept and the entry
          ' is flagged; a MaxRows of Nothing skips truncation.
          If RowCount > CacheItem.MaxRows Then
            CacheItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
          End If
          CacheItem.MasterData = dt
          ' Added to the shared cache before Finalise, so the unfiltered entry is what later calls
          ' reuse.
          CacheItemList.Add(CacheItem)
          CacheItem.Finalise(DataConversionError, id, Nothing, Nothing, Nothing, False)
        Catch sqlError As SqlException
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
        ' A failed load is returned as Finalise left it and skips ApplyLinq; the outer Finally
        ' still hides the hourglass.
        If CacheItem.Success = False Then Return CacheItem
      End If
      If CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
      ' The caller receives a new item built by ApplyLinq rather than the cached entry itself.
      Return CacheItem.ApplyLinq(StocktakeStockLocationID)
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class

End Namespace
