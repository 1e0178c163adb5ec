Imports Microsoft.Data
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client_ImportCount

  ''' <summary>
  ''' Runs usp_GetClient_ImportCount and caches each result per ClientID in memory until expiry.
  ''' This cache is separate from the one in Client.API.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Client_ImportCount"

    ''' <summary>
    ''' This is the default property, so api(id) checks the cache. It is true only when exactly one
    ''' item carries that ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#Region "CTOR"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

    ''' <summary>
    ''' Returns the cached counts for ClientID or loads them. Exceptions are handed to Finalise
    ''' rather than thrown, so callers check Success on the result.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem
      'Different datasets return from the multiple overloads of the GET method
      'depending upon the parameters which are passed. Each GET method can return
      'a different dataset, and each CacheItem must therefore be restricted to only
      'those datasets which it represents (with a parameter set unique to the GET 
      'overload), otherwise duplication will occur.

      'Create a CacheItem to cater for the current overload GET request (whether
      'it is new or already exists in the CacheItemList).
      Dim _CurrentCacheItem As New CacheItem(ClientID)

      'Set remaining non-default properties.
      _CurrentCacheItem.ProcName = "usp_GetClient_ImportCount"
      _CurrentCacheItem.RootName = "Client_ImportCount"
      _CurrentCacheItem.RootDisplayName = "Client_ImportCount"

      'Declare commonly used variables.
      Dim _ExceptionMessage As String = Nothing

      'Set the last activity date/time.
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      ' The Finally hides the hourglass on every path, including cache hits where it was never
      ' shown.
      Try  'Finally

        'Remove from the CacheItemList any expired CacheItems.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        'Determine whether the required CacheItem already exists in the CacheItemList.
        For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)

          'Determine whether the the current item is a not a maximum row item.
          If Not item.IsMaxRows Then

            'Check for an exact match on parameter values, and exit if found. Note
            'that the static ExactMatch extension is used in place of the operator 
            'a = b for the parameter comparison, in case one is nothing/null.
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              ' The scan order, latest expiry first, makes this the matching item that stays
              ' cached longest.
              _CurrentCacheItem = item
              Exit For
            End If

          Else

            'If the item is a maximum row item, then only an exact match on the
            'parameters is accepted.
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              ' Capped items are reused too, returning the same truncated rows until they expire.
              _CurrentCacheItem = item
              Exit For
            End If

          End If

        Next

        ' Null MasterData means nothing was cached for this ClientID. Loads that fail are not
        ' added, so they are retried next call.
        If _CurrentCacheItem.MasterData Is Nothing Then

          _CurrentCacheItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry and row cap are read with one shared key for this procedure.
          _CurrentCacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_ImportCount)
          _CurrentCacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_ImportCount)
          _CurrentCacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_ImportCount)

          ' Not in a Using block; only the Finally below disposes this connection.
          Dim conn As New Framework.Connection
          Dim command As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim _start As Long = DateTime.Now.Ticks

          'Set the parameters here so they can be logged.
          _CurrentCacheItem.Parameters = _CurrentCacheItem.SQLParameters

          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            ' Turning the false return into an exception routes it to the general catch, with
            ' ConnectionError as the message.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            command = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = _CurrentCacheItem.QueryTimeout,
            .CommandText = _CurrentCacheItem.ProcName
            }

            ' This is a fresh list, separate from the one stored in Parameters for logging.
            command.Parameters.AddRange(_CurrentCacheItem.SQLParameters.ToArray)

            adapter.SelectCommand = command

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            'Check dataset for MaxRows.
            Dim rowcount As Integer = dt.Rows.Count
            ' Rows are capped only when the count exceeds MaxRows. With MaxRows 100 and 150 rows,
            ' 100 are kept and IsMaxRows is set. If MaxRows is 0, CopyToDataTable throws on the
            ' empty sequence.
            If rowcount > _CurrentCacheItem.MaxRows Then
              _CurrentCacheItem.IsMaxRows = True
              dt = (From row As DataRow In dt.AsEnumerable Take (_CurrentCacheItem.MaxRows)).CopyToDataTable
            End If

            _CurrentCacheItem.MasterData = dt
            ' The item is cached before Finalise records the timing.
            CacheItemList.Add(_CurrentCacheItem)

            _CurrentCacheItem.Finalise(_ExceptionMessage, _start)

          Catch ex As SqlClient.SqlException
            ' A SqlException goes in the fifth argument of Finalise; other exceptions go in the
            ' fourth.
            _CurrentCacheItem.Finalise(_ExceptionMessage, _start, , , ex)
          Catch ex As Exception
            _CurrentCacheItem.Finalise(_ExceptionMessage, _start, , ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          'Return if an Exception was raised
          If Not _CurrentCacheItem.Success Then
            ' A failed load returns here without the max-rows trace.
            Return _CurrentCacheItem
          End If

        End If

        'Trace IsMaxRows, if applicable.
        If _CurrentCacheItem.IsMaxRows Then
          ' This runs on cached hits of a capped item too, not only on the load that capped it.
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(_CurrentCacheItem)
        End If

        Return _CurrentCacheItem

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
