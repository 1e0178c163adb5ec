' Fetches the invalid-import rows through a stored procedure that takes no parameters, and keeps
' the resulting DataTable in an in-memory list until it expires. Get first drops expired items
' from that list. It then returns the cached item that expires last, if there is one. Otherwise it
' reads the timeout, expiry and row-limit settings, fills a DataTable, trims it to the row limit,
' and caches the item before calling Finalise. The Validate silo's CacheExpiry clears this list
' after validation, which forces the next Get to query again.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientAssetImport_TorviNo_InvalidImport

'THIS CODE IS AUTO GENERATED

Public Class API

  ''' <summary>
  ''' Used for every connection that Get opens, so one API instance always reads from the same
  ''' server and database.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Shared by all Get calls on this instance; an item joins it only after a successful fill.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ClientAssetImport_TorviNo_InvalidImport"

  ''' <summary>
  ''' True only when exactly one cached item has this ID, so no match and duplicate matches both
  ''' give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(ByVal item As CacheItem) _
                item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get]() As CacheItem
    Dim ProcItem As New CacheItem
    ProcItem.ProcName = "usp_GetClientAssetImport_TorviNo_InvalidImport"
    ProcItem.RootName = "ClientAssetImport_TorviNo_InvalidImport"
    ProcItem.RootDisplayName = "ClientAssetImport_TorviNo_InvalidImport"
    Dim ErrorMessage As String = Nothing

    ' Set before the cache check, so cache hits also count as activity.
    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try
      'Expire Old Items
      For i As Integer = 1 To CacheItemList.Count
        ' The loop runs once per item counted at the start, taking from the front and re-adding to
        ' the back. Each item is therefore checked once, and only items whose ExpiryDateTime is
        ' already past are dropped. For example, three items with one expired leave two.
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      'Return Existing Item
      For Each ProcItem In CacheItemList.OrderByDescending(Function(ByVal item As CacheItem) item.ExpiryDateTime)
        ' Leaving on the first pass makes ProcItem the cached item that expires last. With an
        ' empty list the body never runs, and ProcItem stays the new item with no MasterData.
        Exit For
      Next

      If ProcItem.MasterData Is Nothing Then

        ' This tick value is the ID that CacheExists matches.
        ProcItem.CacheItemID = Date.Now.Ticks
        ProcItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientAssetImport_TorviNo_InvalidImport)
        ProcItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientAssetImport_TorviNo_InvalidImport)
        ProcItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientAssetImport_TorviNo_InvalidImport)

        Dim dbConn As New Connection
        Dim sqlCMD As SqlCommand
        Dim sqlDA As New SqlDataAdapter
        Dim dt As New DataTable
        Dim LinqStartTime As Long = Date.Now.Ticks

        ' SQLParameters builds a new empty list each time, so the procedure runs without
        ' arguments.
        ProcItem.Parameters = ProcItem.SQLParameters

        Try
          GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
          ' A failed open becomes an ordinary exception, so the general Catch records it through
          ' Finalise.
          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConn.ConnectionError)
          End If

          sqlCMD = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ProcItem.QueryTimeout, .CommandText = ProcItem.ProcName}

          sqlCMD.Parameters.AddRange(ProcItem.SQLParameters.ToArray)

          sqlDA.SelectCommand = sqlCMD
          dt.BeginLoadData()
          sqlDA.Fill(dt)
          dt.EndLoadData()

          Dim MasterDataRowCount As Integer = dt.Rows.Count
          ' For example, 1,200 rows with MaxRows 1,000 sets IsMaxRows and keeps the first 1,000
          ' rows. If MaxRows has no value, the comparison is not True and nothing is trimmed.
          If MasterDataRowCount > ProcItem.MaxRows Then
            ProcItem.IsMaxRows = True
            dt = dt.AsEnumerable().Take(ProcItem.MaxRows.Value).CopyToDataTable
          End If

          ProcItem.MasterData = dt
          ' An item is cached only when the fill gets this far; any exception before this line
          ' leaves the list unchanged, so the next call queries again.
          CacheItemList.Add(ProcItem)
          ProcItem.Finalise(ErrorMessage, LinqStartTime, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ' SqlExceptions go in their own argument to Finalise, separate from other exceptions.
          ProcItem.Finalise(ErrorMessage, LinqStartTime, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ProcItem.Finalise(ErrorMessage, LinqStartTime, Nothing, ex, Nothing, False)
        Finally
          If dbConn IsNot Nothing Then dbConn.CloseConn()
          dbConn.Dispose()
          sqlDA.Dispose()
        End Try

        ' A failed item returns here and skips the max-rows callback.
        If Not ProcItem.Success Then
          Return ProcItem
        End If

      End If

      ' This also runs on cache hits, because IsMaxRows stays set on the cached item.
      If ProcItem.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ProcItem)
      Return ProcItem
    Finally
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem
  'OUTPUT COLS
  '-----------
  'SERIALNUMBER nvarchar(100)
  'ASSETTYPE nvarchar(MAX)
  'ERRORMESSAGE nvarchar(MAX)
  'ROWNO int,

  'SQL COUNT MATCHES SQLMasterData
  'LINQ PARAMS ADD ALL SQL PARAMS
  'LINQ PARAMS APPEND ADDITIONAL

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim returnValue As New List(Of SqlParameter)
      Return returnValue
    End Get
  End Property

  ''' <summary>
  ''' A copy of SQLParameters, so extra LINQ parameters can be appended without changing the
  ''' procedure's argument list.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim returnValue As New List(Of SqlParameter)
      returnValue.AddRange(SQLParameters)
      Return returnValue
    End Get
  End Property

End Class

End Namespace
