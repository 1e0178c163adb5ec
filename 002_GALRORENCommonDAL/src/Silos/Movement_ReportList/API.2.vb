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
Namespace Silos.Movement_ReportList

Partial Public Class API

#Region " Internal Properties "

  ''' <summary>
  ''' Items stay here until their expiry passes. Each API instance keeps its own list.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "Movement_ReportList"

#End Region

#Region " Cache Methods "

  ''' <summary>
  ''' Determines whether the cache contains a cacheItem with the specified ID
  ''' </summary>
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one item has this ID. Two items sharing an ID give False.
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
  ''' Gets the movement report list data table from the data layer
  ''' </summary>
  Public Function [Get](ByVal ID As System.Nullable(Of Integer)) As CacheItem
    Const DataConversionError As String = Nothing
    Dim CacheItem As New CacheItem(ID)
    CacheItem.ProcName = "usp_GetMovement_ReportList"
    CacheItem.RootName = "Movement_ReportList"
    CacheItem.RootDisplayName = "Movement_ReportList"
    ' Stamped on cache hits as well as on database loads.
    APSV.LastActivityDateTime = DateTime.Now
    Try
      For Each expiredItem As CacheItem In CacheItemList.Where(Function(item) item.ExpiryDateTime < Date.Now)
        CacheItemList.TryTake(expiredItem)
      Next
      ' The newest expiry is checked first, so the latest load wins. Capped or not, an item is
      ' reused only when its ID matches exactly.
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If cachedItem.IsMaxRows Then
          If ExactMatch(cachedItem.ID, ID) Then
            CacheItem = cachedItem
            Exit For
          End If
        Else
          If ExactMatch(cachedItem.ID, ID) Then
            CacheItem = cachedItem
            Exit For
          End If
        End If
      Next
      If CacheItem.MasterData Is Nothing Then
        ' Ticks count 100-nanosecond units, so items loaded within the same tick share an ID.
        CacheItem.CacheItemID = DateTime.Now.Ticks
        CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(QueryTimeoutProfile.Silo.Movement_ReportList.[Get])
        CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(ExpiryProfile.Silo.Movement_ReportList.[Get])
        CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(MaxRowProfile.Silo.Movement_ReportList.[Get])
        Dim c As New Connection
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim callId As Long = DateTime.Now.Ticks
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
          ' An SqlParameter can sit in only one command's collection at a time. Reading
          ' SQLParameters again gives a new list, not the one kept in Parameters.
          command.Parameters.AddRange(CacheItem.SQLParameters.ToArray())
          da.SelectCommand = command
          ' Notifications, index upkeep and constraint checks are suspended during the fill.
          ' EndLoadData checks constraints again and can throw, which the general catch records.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          Dim RowCount As Integer = dt.Rows.Count
          ' The item is flagged once the row count reaches MaxRows, and no rows are trimmed. With
          ' MaxRows 500, a result of 500 rows is flagged and 499 is not. A MaxRows of Nothing
          ' flags nothing.
          If CacheItem.MaxRows > RowCount Then
          ElseIf CacheItem.MaxRows <= RowCount Then
            CacheItem.IsMaxRows = True
          End If
          CacheItem.MasterData = dt
          ' Reached only after a successful fill, so failed loads are never cached.
          CacheItemList.Add(CacheItem)
          CacheItem.Finalise(DataConversionError, callId)
        Catch sqlError As SqlException
          CacheItem.Finalise(DataConversionError, callId,, sqlError)
        Catch dalError As Exception
          CacheItem.Finalise(DataConversionError, callId, dalError)
        Finally
          If c Is Nothing = False Then
            c.CloseConn()
          End If
          c.Dispose()
          da.Dispose()
        End Try
        ' A failed load returns without raising the max-rows handler.
        If CacheItem.Success = False Then Return CacheItem
      End If
      ' Also raised for cached hits, because IsMaxRows is stored on the cached item.
      If CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
      Return CacheItem
    Finally
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class

End Namespace
