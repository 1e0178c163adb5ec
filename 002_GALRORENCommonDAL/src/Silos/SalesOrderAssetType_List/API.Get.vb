' Returns the asset type list for a sales order as a CacheItem and serves it from an in-memory
' cache where it can. Get first drops expired items, then looks for a remaining item whose
' SalesOrderID matches. Only when none is found does it run usp_GetSalesOrderAssetType_List, cut
' the rows to MaxRows and add the new item to the cache. A failed query is recorded on the item
' through Finalise and returned without being cached. The sales order asset type process silo
' empties this cache from outside after each of its runs.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderAssetType_List

  Public Class API

#Region " PROPERTIES "

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
    Private _CacheName As String

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
      Get
        Return _CacheItemList
      End Get
      Set(value As Concurrent.BlockingCollection(Of CacheItem))
        _CacheItemList = value
      End Set
    End Property

    Friend Property CacheName As String
      Get
        Return _CacheName
      End Get
      Set(value As String)
        _CacheName = value
      End Set
    End Property

    ''' <summary>
    ''' True only when exactly one cached item has this id; duplicates make it False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " CONSTRUCTORS "

    ''' <summary>
    ''' Creates an empty cache, so the first Get for any SalesOrderID goes to the database.
    ''' </summary>
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)
      CacheName = "SalesOrderAssetType_List"
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " GET SINGULAR OBJECT METHOD "

    ''' <summary>
    ''' The SalesOrderID, including Nothing, is the only cache key, compared through
    ''' GeneralHelpers.ExactMatch. The returned object may be a shared cached instance rather than a
    ''' new one.
    ''' </summary>
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

      '''''''''''''''''''''''''''''''''''''''''''''''''
      ' GET OBJ DAL CODE
      '''''''''''''''''''''''''''''''''''''''''''''''''

      Dim Obj As New CacheItem(SalesOrderID)
      Obj.ProcName = "usp_GetSalesOrderAssetType_List"
      Obj.RootName = "SalesOrderAssetType_List"
      Obj.RootDisplayName = "SalesOrderAssetType_List"
      Dim CallingProc As String = Nothing

      '''''''''''''''''''''''''''''''''''''''''''''''''
      ' CLEAN THE CACHE
      '''''''''''''''''''''''''''''''''''''''''''''''''

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      ' HideDALHourGlass runs on every exit, including cache hits, where ShowDALHourGlass was
      ' never invoked.
      Try

        ' Step 1. Clean out expired items
        For i As Integer = 1 To CacheItemList.Count
          ' Dont mind about the return status...
          Dim item As CacheItem = Nothing
          ' Each pass takes one item and puts it back only if it has not expired. The loop bound
          ' is fixed at the starting Count, so each item is visited once. Example: 3 items with
          ' one expired leaves 2 after the loop. A failed TryTake leaves item as Nothing, and
          ' AndAlso then skips the expiry check.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        ' Step 2. See if there is an existing Non-Expired cache item
        For Each item As CacheItem In From i In CacheItemList Order By i.ExpiryDateTime Descending
          ' Items are scanned newest expiry first, so the most recently fetched match wins. Either
          ' branch takes that first match, whether or not its data was cut to MaxRows.
          If item.IsMaxRows AndAlso
            GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
            'Check for a "IsMaxRows" version of the dataset in cache. IsMaxRows = True when the cache data has exceeded CacheItem.MaxRows
            Obj = item 'Just use existing record, the max rows setting will prevent dataset being too large 
            Exit For
          ElseIf GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
            Obj = item
            Exit For
          End If
        Next

        '''''''''''''''''''''''''''''''''''''''''''''''''
        ' PERFORM THE DAL PROC CALL
        '''''''''''''''''''''''''''''''''''''''''''''''''

        If Obj.MasterData Is Nothing Then 'If already got data then don't get the data again

          ' Only a new object reaches here, because cached items already hold MasterData. The tick
          ' count becomes the id that CacheExists looks up.
          Obj.CacheItemID = Date.Now.Ticks
          Obj.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderAssetType_List)
          Obj.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderAssetType_List)
          ' These three per-procedure settings are read fresh on each database call, so a changed
          ' setting affects only items fetched after the change.
          Obj.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderAssetType_List)

          Dim conn As New Framework.Connection
          Dim command As SqlClient.SqlCommand
          Dim Adp As New SqlClient.SqlDataAdapter
          Dim DT As New DataTable

          ' Remember the start time
          Dim stopWatchStartTicks As Long = Date.Now.Ticks

          ' SQLParameters builds a new list on every read, so Parameters and the command each get
          ' their own list.
          Obj.Parameters = Obj.SQLParameters

          Try

            '##### SHOW HOURGLASS
            APSV.ShowDALHourGlass?.Invoke()

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' OPEN A CONNECTION
            '''''''''''''''''''''''''''''''''''''''''''''''''

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' THE COMMAND OBJECT
            '''''''''''''''''''''''''''''''''''''''''''''''''

            command = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Obj.QueryTimeout,
              .CommandText = Obj.ProcName}
            command.Parameters.AddRange(Obj.SQLParameters.ToArray)

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' THE ADAPTER OBJECT
            '''''''''''''''''''''''''''''''''''''''''''''''''

            Adp.SelectCommand = command

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' RUN THE PROC AND FILL THE DATA TABLE
            '''''''''''''''''''''''''''''''''''''''''''''''''

            DT.BeginLoadData() 'Turns off notifications, index maintenance, and constraints while loading data.
            ' The connection is already open, so Fill uses it as it is.
            Adp.Fill(DT)
            DT.EndLoadData()

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' SET IS MAX ROWS
            '''''''''''''''''''''''''''''''''''''''''''''''''

            If DT.Rows.Count > Obj.MaxRows Then
              ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and DT is
              ' replaced by a copy holding the first 500 rows.
              Obj.IsMaxRows = True
              DT = DT.AsEnumerable.Take(Obj.MaxRows).CopyToDataTable
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' GRAB DATA
            '''''''''''''''''''''''''''''''''''''''''''''''''

            Obj.MasterData = DT

            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' ADD DTO TO CACHE
            '''''''''''''''''''''''''''''''''''''''''''''''''

            CacheItemList.Add(Obj)

            ' Set INFO
            Obj.Finalise(CallingProc, stopWatchStartTicks, Nothing, Nothing, Nothing, False)

          Catch SQLEx As SqlClient.SqlException
            '''''''''''''''''''''''''''''''''''''''''''''
            ' SQL Exception occured
            '''''''''''''''''''''''''''''''''''''''''''''

            ' Set INFO
            Obj.Finalise(CallingProc, stopWatchStartTicks, Nothing, Nothing, SQLEx, False)

          Catch ex As Exception
            '''''''''''''''''''''''''''''''''''''''''''''
            ' Other Exception occured
            '''''''''''''''''''''''''''''''''''''''''''''

            ' Set INFO
            Obj.Finalise(CallingProc, stopWatchStartTicks, Nothing, ex, Nothing, False)

          Finally
            '''''''''''''''''''''''''''''''''''''''''''''
            ' CLEANUP
            '''''''''''''''''''''''''''''''''''''''''''''

            If conn IsNot Nothing Then
              ' The connection is closed whether the fill succeeded or failed.
              conn.CloseConn()
            End If

            conn.Dispose()
            Adp.Dispose()

          End Try

          ' A failed item is returned before the IsMaxRows callback. Because the exception skipped
          ' the cache Add, the next Get tries the database again.
          If Obj.Success = False Then Return Obj

        End If

        ' Fires on every call that returns a truncated item, whether it is freshly fetched or
        ' served from the cache.
        If Obj.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(Obj)

        Return Obj

      Finally

        '##### HIDE HOURGLASS
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

  End Class

End Namespace
