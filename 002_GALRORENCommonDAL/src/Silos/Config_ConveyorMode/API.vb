' Serves Config_ConveyorMode configuration rows from an in-memory cache and falls back to the
' usp_GetConfig_ConveyorMode stored procedure on a miss. Get first resolves the calling web user,
' then purges expired entries, then looks for a cached entry whose ConfigID matches. Only when
' none matches does it open a connection, fill a DataTable, cut it to the configured row limit and
' store the result. CacheItemList is shared by all calls on one API instance and receives only
' items whose fill succeeded. The APSV hourglass and max-rows callbacks let the host react around
' each fetch.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.Config_ConveyorMode
Public Class API

  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

  ''' <summary>
  ''' Holds cached results, and each entry stays until a later Get finds its ExpiryDateTime has
  ''' passed.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Config_ConveyorMode"


  ''' <summary>
  ''' True only when exactly one cached entry carries the given ID, so an absent ID gives False, and
  ''' so do two entries sharing one ID.
  ''' </summary>
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ConfigID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim cachedResult As New CacheItem(ConfigID) With {.ProcName = "usp_GetConfig_ConveyorMode",
                                                               .RootName = "Config_ConveyorMode",
                                                               .RootDisplayName = "Config_ConveyorMode"}
    Dim user As String = Nothing

    APSV.LastActivityDateTime = Date.Now
    Try
      ' A web call without a user ID returns at once, without reading the cache or the database.
      If APSV.IsWeb AndAlso Not WebUID.HasValue Then
        cachedResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return cachedResult
      End If

      If WebUID.HasValue Then
        Dim userDetails As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not userDetails.Success Then
          cachedResult.Finalise(user, Nothing, userDetails.ExtendedErrorMessage, Nothing, Nothing, False)
          Return cachedResult
        End If
        ' The name from the first row of the user lookup is passed to every later Finalise call.
        user = userDetails.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      'Remove old cached items
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' Each pass takes one entry out and puts it back only if it has not expired, over as many
        ' passes as there were entries at the start. For example, three entries with one expired
        ' leave two.
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      ' Check memory cache for record
      For Each item As CacheItem In (From i As CacheItem In CacheItemList Order By i.ExpiryDateTime Descending)
        ' Entries are visited with the latest expiry first, so the most recently stored match
        ' wins. Both branches stop at the first entry whose ConfigID GeneralHelpers.ExactMatch
        ' accepts.
        If item.IsMaxRows Then
        If GeneralHelpers.ExactMatch(item.ConfigID, ConfigID) Then
          cachedResult = item
          Exit For
        Else
          Continue For
        End If

        Else

          If GeneralHelpers.ExactMatch(item.ConfigID, ConfigID) Then
          cachedResult = item
          Exit For
        End If
        End If

      Next

      ' Cached item not found. Get master data.
      If cachedResult.MasterData Is Nothing Then
        ' Reached only when no cached entry matched, because every stored entry has MasterData set
        ' before it is added. The Ticks value becomes the ID that CacheExists looks up.
        cachedResult.CacheItemID = Date.Now.Ticks
        cachedResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConfig_ConveyorMode)
        cachedResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConfig_ConveyorMode)
        cachedResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConfig_ConveyorMode)
        Dim conn = New GALROREN.Common.DAL.Framework.Connection
        Dim SqlCmd As SqlClient.SqlCommand        'command object
        Dim SqlAdp As New SqlClient.SqlDataAdapter    'data adapter
        Dim SqlDt As New DataTable                'data table
        ' The start tick count is passed to Finalise on success and failure alike.
        Dim exTime As Long = Date.Now.Ticks

        ' Each read of SQLParameters builds a new list, so the list recorded here and the one
        ' attached to the command below are separate lists.
        cachedResult.Parameters = cachedResult.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          ' A failed open is turned into an exception so the general catch below reports it.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If
          SqlCmd = New SqlClient.SqlCommand
          SqlCmd.Connection = conn.Conn
          SqlCmd.CommandType = CommandType.StoredProcedure
          SqlCmd.CommandTimeout = cachedResult.QueryTimeout
          SqlCmd.CommandText = cachedResult.ProcName
          SqlCmd.Parameters.AddRange(cachedResult.SQLParameters.ToArray)
          SqlAdp.SelectCommand = SqlCmd
          SqlDt.BeginLoadData()
          SqlAdp.Fill(SqlDt)
          SqlDt.EndLoadData()
          Dim totalRows As Integer = SqlDt.Rows.Count
          ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
          ' 500 rows are kept.
          If totalRows > cachedResult.MaxRows Then
            cachedResult.IsMaxRows = True
          SqlDt = SqlDt.AsEnumerable.Take(cachedResult.MaxRows).CopyToDataTable
        End If

          ' The item is cached only after the fill succeeds, so an exception thrown above keeps it
          ' out of the cache. Later hits return this same object.
          cachedResult.MasterData = SqlDt

          ' Add newly cached item to memory cache
          CacheItemList.Add(cachedResult)
        cachedResult.Finalise(user, exTime, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
        ' SQL errors go into their own Finalise argument, separate from other exceptions.
        cachedResult.Finalise(user, exTime, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
        cachedResult.Finalise(user, exTime, Nothing, ex, Nothing, False)
        Finally
          ' Runs on every outcome, closing the connection and disposing the adapter even when the
          ' open or the fill failed.
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          SqlAdp.Dispose()
        End Try
        ' A failed fetch returns before the max-rows callback runs.
        If Not cachedResult.Success Then
          Return cachedResult
        End If

      End If
      ' Cache hits also carry IsMaxRows, so the host hears about truncation whether the data came
      ' from the cache or the database.
      If cachedResult.IsMaxRows Then
      APSV.HandleDALIsMaxRows?.Invoke(cachedResult)
    End If
      Return cachedResult

  Finally
      ' Runs on every exit from Get, including the early returns made before the hourglass was
      ' shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
