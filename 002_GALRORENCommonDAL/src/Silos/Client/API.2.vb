Imports Microsoft.Data
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client

  ''' <summary>
  ''' Runs usp_GetClient and keeps each result in memory per ClientID until it expires. Each API
  ''' instance has its own cache list.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Client"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. IDs are set from DateTime.Now.Ticks when
    ''' an item is loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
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
    ''' Returns the cached item for ClientID, or loads it from the database. Load exceptions are
    ''' caught and passed to Finalise rather than thrown, so callers check Success on the returned
    ''' item.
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
      _CurrentCacheItem.ProcName = "usp_GetClient"
      _CurrentCacheItem.RootName = "Client"
      _CurrentCacheItem.RootDisplayName = "Client"

      'Declare commonly used variables.
      Dim _ExceptionMessage As String = Nothing

      'Set the last activity date/time.
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      ' This Finally hides the hourglass on every exit, including cache hits where it was never
      ' shown.
      Try  'Finally

        'Remove from the CacheItemList any expired CacheItems.
        For Each item As CacheItem In (From ci As CacheItem In CacheItemList Where ci.ExpiryDateTime <= DateTime.Now)
          CacheItemList.TryTake(item)
        Next

        'Determine whether the required CacheItem already exists in the CacheItemList.
        For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)

          'Determine whether the the current item is a not a maximum row item.
          If Not item.IsMaxRows Then

            'Check for an exact match on parameter values, and exit if found. Note
            'that the static ExactMatch extension is used in place of the operator 
            'a = b for the parameter comparison, in case one is nothing/null.
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              ' The scan runs from the latest expiry down, so this takes the matching item that
              ' will stay cached longest.
              _CurrentCacheItem = item
              Exit For
            End If

          Else

            'If the item is a maximum row item, then only an exact match on the
            'parameters is accepted.
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              ' A capped result is reused as well, so repeat calls get the same truncated rows
              ' until it expires.
              _CurrentCacheItem = item
              Exit For
            End If

          End If

        Next

        ' Null MasterData means no cached match. A load that throws before the Add below never
        ' enters the list, so the next call tries again.
        If _CurrentCacheItem.MasterData Is Nothing Then

          ' CacheExists looks items up by this ID.
          _CurrentCacheItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry and row cap are all read with the same key for this procedure.
          _CurrentCacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(20438)
          _CurrentCacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(20438)
          _CurrentCacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(20438)

          Using conn As New Framework.Connection
            Dim command As SqlClient.SqlCommand
            Dim adapter As New SqlClient.SqlDataAdapter
            Dim dt As New DataTable
            ' Start ticks that Finalise uses to time the call.
            Dim _start As Long = DateTime.Now.Ticks

            'Set the parameters here so they can be logged.
            _CurrentCacheItem.Parameters = _CurrentCacheItem.SQLParameters

            Try
              GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

              ' OpenConn reports failure by return value. Throwing here sends that failure to the
              ' general catch, with ConnectionError as the message.
              If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

              command = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = _CurrentCacheItem.QueryTimeout,
              .CommandText = _CurrentCacheItem.ProcName
              }

              ' A second, fresh list is used here. The list stored in Parameters is kept for
              ' logging and is never attached to the command.
              command.Parameters.AddRange(_CurrentCacheItem.SQLParameters.ToArray)

              adapter.SelectCommand = command

              ' BeginLoadData suspends notifications, index upkeep and constraints while Fill adds
              ' rows. EndLoadData turns them back on.
              dt.BeginLoadData()
              adapter.Fill(dt)
              dt.EndLoadData()

              'Check dataset for MaxRows.
              Dim rowcount As Integer = dt.Rows.Count
              ' Only a count above MaxRows counts as capped. With MaxRows 500, 501 rows keep the
              ' first 500 and set IsMaxRows, while 500 rows stay uncapped. If MaxRows is 0, Take
              ' returns nothing and CopyToDataTable throws, which lands in the general catch.
              If rowcount > _CurrentCacheItem.MaxRows Then
                _CurrentCacheItem.IsMaxRows = True
                dt = (From row As DataRow In dt.AsEnumerable Take (_CurrentCacheItem.MaxRows)).CopyToDataTable
              End If

              _CurrentCacheItem.MasterData = dt
              ' The item is added before Finalise runs, so it is already cached when timing is
              ' recorded.
              CacheItemList.Add(_CurrentCacheItem)

              _CurrentCacheItem.Finalise(_ExceptionMessage, _start)

            Catch ex As SqlClient.SqlException
              ' A SqlException goes in the fifth argument of Finalise; any other exception goes in
              ' the fourth.
              _CurrentCacheItem.Finalise(_ExceptionMessage, _start, , , ex)
            Catch ex As Exception
              _CurrentCacheItem.Finalise(_ExceptionMessage, _start, , ex)
            Finally
              conn.CloseConn()
              conn.Dispose()
              adapter.Dispose()
            End Try

          End Using

          'Return if an Exception was raised
          If Not _CurrentCacheItem.Success Then
            ' A failed load returns here, without the max-rows trace.
            Return _CurrentCacheItem
          End If

        End If

        'Trace IsMaxRows, if applicable.
        If _CurrentCacheItem.IsMaxRows Then
          ' This runs on cache hits of a capped item too, not only on the load that capped it.
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(_CurrentCacheItem)
        End If

        Return _CurrentCacheItem

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
