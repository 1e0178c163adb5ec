Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_EmailList

''' <summary>
''' Serves the email list from an in-memory cache and runs the proc again only when no unexpired
''' item is left.
''' </summary>
Public Class API

#Region " Properties "

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "ClientInvoice_EmailList"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this ID, so duplicate IDs count as absent.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Methods "

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Gets the data required using an SP from Cache if it exists or from the DB and updates the Cache if necessary
  ''' </summary>
  Public Function [Get]() As CacheItem

    Dim item As New CacheItem With {
      .ProcName = "usp_GetClientInvoice_EmailList",
      .RootName = "ClientInvoice_EmailList",
      .RootDisplayName = "ClientInvoice_EmailList"
    }
    Dim methodName As String = Nothing

    'increment the time so we know when the last activity occurred so we can dispose it nicely if idle.
    APSV.LastActivityDateTime = Date.Now

    ' The outer Finally hides the hour glass on every path, including cache hits and early
    ' returns.
    Try

      'remove old cacheitems
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      'get cacheitem (now the latest)
      For Each latestItem As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' The cached item replaces the blank one, so its MasterData being set skips the fetch
        ' below.
        item = latestItem
        Exit For
      Next

      'if not exists
      If item.MasterData Is Nothing Then

        ' Ticks double as the cache ID. Two fetches in the same tick would share an ID.
        item.CacheItemID = Date.Now.Ticks
        ' These settings are read on each cache miss, so changed values apply to the next fetch.
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice_EmailList)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice_EmailList)
        item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice_EmailList)
        Dim conn As New DAL.Framework.Connection
        Dim sqlCmd As SqlCommand
        Dim sqlAda As New SqlDataAdapter
        Dim dt As New DataTable
        Dim executeStartTicks As Long = Date.Now.Ticks
        item.Parameters = item.SQLParameters

        Try

          'does the user want to show the hour glass??
          APSV.ShowDALHourGlass?.Invoke()

          'open conn
          If Not conn.OpenConn(_appDbCredentials.Server, _
                               _appDbCredentials.Database, _
                               _appDbCredentials.UserName, _
                               _appDbCredentials.Password) Then
            ' Thrown so the catches below record the failure on the item instead of letting it
            ' escape.
            Throw New Exception(conn.ConnectionError)
          End If

          'sqlCmd
          sqlCmd = New SqlCommand With
          {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = item.QueryTimeout,
            .CommandText = item.ProcName
          }

          'parameters
          sqlCmd.Parameters.AddRange(item.SQLParameters.ToArray)
          sqlAda.SelectCommand = sqlCmd
          dt.BeginLoadData()

          'fill
          sqlAda.Fill(dt)
          dt.EndLoadData()

          'does the user want to limit the number of rows??
          If dt.Rows.Count > item.MaxRows Then
            ' Reached only when MaxRows has a value. A null MaxRows makes the comparison Nothing,
            ' which If treats as false, so no cap applies. For example, 1,200 rows with MaxRows
            ' 1,000 keeps the first 1,000.
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
          End If

          ' Only a completed fetch reaches the cache. Failures go to the catches and are never
          ' stored.
          item.MasterData = dt

          'set cache
          CacheItemList.Add(item)

          'set item results
          item.Finalise(methodName, executeStartTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          'set item results
          item.Finalise(methodName, executeStartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          'set item results
          item.Finalise(methodName, executeStartTicks, Nothing, ex, Nothing, False)
        Finally

          'close conn
          conn?.CloseConn()
          conn.Dispose() 'must use dispose here other conns will hang around in pool
          sqlAda.Dispose()

        End Try

        ' A failed fetch returns before the max-rows handler runs.
        If Not item.Success Then
          Return item
        End If

      End If

      ' Also runs on cache hits, because IsMaxRows stays on the cached item.
      If item.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If

      'return the item
      Return item

    Finally

      'does the user want to show the hour glass??
      APSV.HideDALHourGlass?.Invoke()

    End Try

  End Function

#End Region

#Region " Children "

#End Region

End Class

End Namespace
