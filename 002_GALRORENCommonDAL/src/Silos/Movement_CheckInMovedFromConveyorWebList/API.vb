' Serves the check-in list through an in-memory cache keyed by WebUID. When a WebUID is given, Get
' first looks up the user name. It then drops expired entries from CacheItemList and reuses the
' entry with the latest expiry whose WebUID matches. Only on a miss does it run the stored
' procedure and cap the rows at MaxRows, and it adds the new entry to CacheItemList only when that
' load succeeds. Every result, cached or fresh, goes through CacheItem.ApplyLinq, which returns a
' row-filtered copy instead of the cached object. The hourglass and max-rows callbacks on APSV are
' invoked with ?. and may be Nothing.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.Movement_CheckInMovedFromConveyorWebList
  Public Class API

#Region " Declarations "

    ' Fields
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_CheckInMovedFromConveyorWebList"
    ''' <summary>
    ''' Server, database and login used for every connection Get opens; set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ' Properties
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Counts matches, so the result is True only when exactly one item has this ID; two items
        ' sharing an ID give False. IDs come from DateTime.Now.Ticks in Get.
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
    ''' WebUID both keys the cache lookup and selects the row-security filter in ApplyLinq; Nothing
    ''' skips the user lookup and, outside web mode, yields unfiltered rows.
    ''' </summary>
    Public Function [Get](Optional [WebUID] As Integer? = Nothing) As CacheItem

      Dim t0 As Long, username As String
      Dim cacheItem As CacheItem = New CacheItem([WebUID])
      cacheItem.ProcName = "usp_GetMovement_CheckInMovedFromConveyorWebList"
      cacheItem.RootName = "Movement_CheckInMovedFromConveyorWebList"
      cacheItem.RootDisplayName = "Movement_CheckInMovedFromConveyorWebList"
      username = Nothing
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try
        ' In web mode a request without a WebUID gets an item finalised with no data and no query;
        ' the outer Finally still calls HideDALHourGlass even though Show was never called.
        If GALROREN.Common.Helpers.APSV.IsWeb AndAlso Not [WebUID].HasValue Then
          cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cacheItem
        End If
        If [WebUID].HasValue Then
          Dim ciUser As GALROREN.Common.DAL.Framework.CacheItem, dtUser As DataTable
          ' The user lookup only supplies the name passed to Finalise; a failed lookup returns its
          ' extended error message without touching the cache.
          ciUser = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get([WebUID])
          If Not ciUser.Success Then
            cacheItem.Finalise(username, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheItem
          Else
            dtUser = ciUser.Data
            username = dtUser.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        ' Takes exactly Count items, counted once at loop start, and re-adds only unexpired ones.
        ' The default backing store is a ConcurrentQueue, so each TryTake removes the oldest entry
        ' and Add appends at the end, and every entry is checked once. Example: three entries with
        ' one expired leave two.
        For i As Integer = 1 To CacheItemList.Count
          Dim item_ As CacheItem = Nothing
          If CacheItemList.TryTake(item_) AndAlso item_.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item_)
        Next

        ' Latest expiry first, so the freshest matching entry wins; both branches accept an item
        ' only when ExactMatch holds on WebUID.
        For Each item_ As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If item_.IsMaxRows Then
            If Not item_.[WebUID].ExactMatch([WebUID]) Then Continue For
            cacheItem = item_
            Exit For
          Else
            If item_.[WebUID].ExactMatch([WebUID]) Then
              cacheItem = item_
              Exit For
            End If
          End If
        Next

        ' Cached entries get MasterData before they are added, so Nothing here means no entry
        ' matched and the procedure must run.
        If cacheItem.MasterData Is Nothing Then
          ' This tick-based ID is what the CacheExists indexer searches for.
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_CheckInMovedFromConveyorWebList)
          cacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_CheckInMovedFromConveyorWebList)
          cacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_CheckInMovedFromConveyorWebList)
          Dim conn As New Framework.Connection, sqlCommand As SqlClient.SqlCommand, sqlDataAdaptor As New SqlClient.SqlDataAdapter, dt As New DataTable
          t0 = DateTime.Now.Ticks
          ' SQLParameters builds new parameter objects on every read, so this stored set and the
          ' set added to the command below are separate; a SqlParameter cannot belong to two
          ' collections.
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
            sqlDataAdaptor.SelectCommand = sqlCommand
            dt.BeginLoadData()
            sqlDataAdaptor.Fill(dt)
            dt.EndLoadData()
            Dim rowCount As Integer = dt.Rows.Count
            ' Example: with MaxRows 500 and 620 rows fetched, the first 500 are kept and IsMaxRows
            ' is set. With MaxRows 0 and any rows, Take yields nothing and CopyToDataTable throws,
            ' which the general Catch records.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If
            cacheItem.MasterData = dt
            ' Reached only after MasterData is set on the success path, so failed loads are never
            ' cached.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(username, t0, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            cacheItem.Finalise(username, t0, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheItem.Finalise(username, t0, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            sqlDataAdaptor.Dispose()
          End Try
          If Not cacheItem.Success Then Return cacheItem
        End If
        ' Also runs on cache hits, because IsMaxRows is kept on the cached entry.
        If cacheItem.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        ' ApplyLinq builds a new item with its own table, so callers never hold the cached
        ' DataTable.
        Return cacheItem.ApplyLinq([WebUID])

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
