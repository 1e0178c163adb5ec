' Serves the processed dispatch-order list through an in-memory cache keyed on all four Get
' arguments. Each call drops expired entries from CacheItemList, then reuses the entry with the
' latest expiry whose four keys match. Only on a miss does it run the stored procedure and cap the
' rows at MaxRows, and it adds the entry only when that load succeeds. There is no user lookup or
' row filtering: username stays Nothing for every Finalise. The object returned on a hit is the
' cached instance itself, so every caller served from that entry shares one DataTable.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.Movement_DispatchOrderProcessedList
  Public Class API

#Region " Declarations "

    ' Fields
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_DispatchOrderProcessedList"
    ''' <summary>
    ''' Server, database and login for every connection Get opens; set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ' Properties
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one item has this tick-based ID; duplicates give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " Constructors "

    Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' A difference in any one of the four arguments means a separate cache entry and a separate
    ''' query.
    ''' </summary>
    Public Function [Get](Optional IsCurrentUser As Boolean = False, Optional IsRecent As Boolean = False, Optional StockCageStockLocationName As String = Nothing, Optional DispatchOrderID As Integer? = Nothing) As CacheItem

      Dim t0 As Long, username As String
      Dim cacheItem As New CacheItem(IsCurrentUser:=IsCurrentUser, IsRecent:=IsRecent, StockCageStockLocationName:=StockCageStockLocationName, DispatchOrderID:=DispatchOrderID)
      cacheItem.ProcName = "usp_GetMovement_DispatchOrderProcessedList"
      cacheItem.RootName = "Movement_DispatchOrderProcessedList"
      cacheItem.RootDisplayName = "Movement_DispatchOrderProcessedList"
      username = Nothing
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try
        ' Requeues each of the Count entries once and drops those already expired, because TryTake
        ' removes from the front of the default queue and Add appends at the end.
        For i As Integer = 1 To CacheItemList.Count
          Dim item_ As CacheItem = Nothing
          If CacheItemList.TryTake(item_) AndAlso item_.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item_)
        Next

        For Each item_ As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If item_.IsMaxRows Then
            ' Entries flagged IsMaxRows must match all four keys by ExactMatch.
            If Not item_.IsCurrentUser.ExactMatch(IsCurrentUser) OrElse Not item_.IsRecent.ExactMatch(IsRecent) OrElse Not item_.StockCageStockLocationName.ExactMatch(StockCageStockLocationName) OrElse Not item_.DispatchOrderID.ExactMatch(DispatchOrderID) Then Continue For
            cacheItem = item_
            Exit For
          Else
            ' Other entries compare the two Booleans and the location name with =, and only
            ' DispatchOrderID by ExactMatch.
            If item_.IsCurrentUser = IsCurrentUser AndAlso item_.IsRecent = IsRecent AndAlso item_.StockCageStockLocationName = StockCageStockLocationName AndAlso item_.DispatchOrderID.ExactMatch(DispatchOrderID) Then
              cacheItem = item_
              Exit For
            End If
          End If
        Next

        ' Cached entries always carry MasterData, so Nothing means a miss.
        If cacheItem.MasterData Is Nothing Then
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_DispatchOrderProcessedList)
          cacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_DispatchOrderProcessedList)
          cacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_DispatchOrderProcessedList)
          Dim conn As New Framework.Connection, sqlCommand As SqlClient.SqlCommand, sqlDataAdapter As New SqlClient.SqlDataAdapter, dt As New DataTable
          t0 = DateTime.Now.Ticks
          ' Each read of SQLParameters makes new objects, so the stored set and the command's set
          ' never share a parameter.
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            sqlCommand = New SqlClient.SqlCommand
            sqlCommand.Connection = conn.Conn
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandTimeout = cacheItem.QueryTimeout
            sqlCommand.CommandText = cacheItem.ProcName
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = sqlCommand
            dt.BeginLoadData()
            sqlDataAdapter.Fill(dt)
            dt.EndLoadData()
            Dim rowCount As Integer = dt.Rows.Count
            ' Strictly greater: with MaxRows 1000, exactly 1000 rows are kept unflagged, while
            ' 1001 rows are cut to 1000 and IsMaxRows is set.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If
            cacheItem.MasterData = dt
            ' Cached only here, after a successful fill and truncation.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(username, t0, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            cacheItem.Finalise(username, t0, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheItem.Finalise(username, t0, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            sqlDataAdapter.Dispose()
          End Try
          ' A failed load returns its finalised item without caching it.
          If Not cacheItem.Success Then Return cacheItem
        End If
        If cacheItem.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        Return cacheItem

      Finally
        ' Runs on every exit, including the early failure return.
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
