Imports Microsoft.Data
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client_DispatchToClientByDispatchLoadID

  ''' <summary>
  ''' Runs usp_GetClient_DispatchToClientByDispatchLoadID and caches each result per DispatchLoadID
  ''' in memory until it expires, with one list per instance.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Client_DispatchToClientByDispatchLoadID"

    ''' <summary>
    ''' This is the default property, so api(id) reads as a cache-existence check. It is true only
    ''' for exactly one item with that ID.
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
    ''' Returns the cached item for DispatchLoadID or loads a new one. Errors are caught and passed
    ''' to Finalise instead of being thrown, so callers read Success on the result.
    ''' </summary>
    Public Function [Get](Optional DispatchLoadID As Integer? = Nothing) As CacheItem
      'Different datasets return from the multiple overloads of the GET method
      'depending upon the parameters which are passed. Each GET method can return
      'a different dataset, and each CacheItem must therefore be restricted to only
      'those datasets which it represents (with a parameter set unique to the GET 
      'overload), otherwise duplication will occur.

      'Create a CacheItem to cater for the current overload GET request (whether
      'it is new or already exists in the CacheItemList).
      Dim _CurrentCacheItem As New CacheItem(DispatchLoadID)

      'Set remaining non-default properties.
      _CurrentCacheItem.ProcName = "usp_GetClient_DispatchToClientByDispatchLoadID"
      _CurrentCacheItem.RootName = "Client_DispatchToClientByDispatchLoadID"
      _CurrentCacheItem.RootDisplayName = "Client_DispatchToClientByDispatchLoadID"

      'Declare commonly used variables.
      Dim _ExceptionMessage As String = Nothing

      'Set the last activity date/time.
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      ' The Finally always hides the hourglass, even on cache hits that never showed it.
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
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchLoadID, DispatchLoadID) Then
              ' Items are scanned from the latest expiry down, so the first match is the one that
              ' will remain cached longest.
              _CurrentCacheItem = item
              Exit For
            End If

          Else

            'If the item is a maximum row item, then only an exact match on the
            'parameters is accepted.
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchLoadID, DispatchLoadID) Then
              ' Capped items are matched the same way, so a repeat call returns the same truncated
              ' rows until expiry.
              _CurrentCacheItem = item
              Exit For
            End If

          End If

        Next

        ' Null MasterData means no cached match was found. Failed loads are never added to the
        ' list, so they are retried on the next call.
        If _CurrentCacheItem.MasterData Is Nothing Then

          _CurrentCacheItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry and row cap share one key for this procedure.
          _CurrentCacheItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_DispatchToClientByDispatchLoadID)
          _CurrentCacheItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_DispatchToClientByDispatchLoadID)
          _CurrentCacheItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_DispatchToClientByDispatchLoadID)

          ' Not in a Using block; the Finally below is the only place this connection is disposed.
          Dim conn As New Framework.Connection
          Dim command As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim _start As Long = DateTime.Now.Ticks

          'Set the parameters here so they can be logged.
          _CurrentCacheItem.Parameters = _CurrentCacheItem.SQLParameters

          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            ' A false return becomes an exception here, so the general catch records
            ' ConnectionError.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            command = New SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = _CurrentCacheItem.QueryTimeout,
            .CommandText = _CurrentCacheItem.ProcName
            }

            command.Parameters.AddRange(_CurrentCacheItem.SQLParameters.ToArray)

            adapter.SelectCommand = command

            ' Constraints, notifications and index upkeep stay suspended until EndLoadData.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            'Check dataset for MaxRows.
            Dim rowcount As Integer = dt.Rows.Count
            ' Rows are capped only when the count exceeds MaxRows. With MaxRows 200 and 250 rows,
            ' the first 200 are kept and IsMaxRows is set. A MaxRows of 0 makes CopyToDataTable
            ' throw on the empty sequence.
            If rowcount > _CurrentCacheItem.MaxRows Then
              _CurrentCacheItem.IsMaxRows = True
              dt = (From row As DataRow In dt.AsEnumerable Take (_CurrentCacheItem.MaxRows)).CopyToDataTable
            End If

            _CurrentCacheItem.MasterData = dt
            ' The item is cached before Finalise records the timing.
            CacheItemList.Add(_CurrentCacheItem)

            _CurrentCacheItem.Finalise(_ExceptionMessage, _start)

          Catch ex As SqlClient.SqlException
            ' A SqlException is passed in the fifth argument, any other exception in the fourth.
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
            ' Failed loads return here and skip the max-rows trace.
            Return _CurrentCacheItem
          End If

        End If

        'Trace IsMaxRows, if applicable.
        If _CurrentCacheItem.IsMaxRows Then
          ' This fires on every cache hit of a capped item as well as on the initial load.
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(_CurrentCacheItem)
        End If

        Return _CurrentCacheItem

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
