' Reads, saves and deletes conveyor lane owner client rows through stored procedures, and keeps
' read results in an in-memory cache. Get first drops expired cache items and returns the newest
' one left. It only queries the database when no cached item holds data, and it cuts oversized
' results to the configured row limit and flags them. Save and Delete run their procedures, then
' clear this cache and the Config_ConveyorMode cache so the next Get reloads. Each method sets
' APSV.LastActivityDateTime, and database errors are recorded through Finalise on the returned
' result instead of being rethrown.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ConveyorLaneOwnerClient
Public Class API
  ''' <summary>
  ''' These credentials are used for every OpenConn call in this class.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Thread-safe store of Get results, emptied as a whole by CacheExpiry after any Save or Delete.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ConveyorLaneOwnerClient"

  ''' <summary>
  ''' True only when exactly one cached item has the given ID, so no match and duplicate matches
  ''' both give False; as the default property it is read as api(id).
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      Return (From item In Me.CacheItemList
              Where item.CacheItemID = id
              ).Count = 1
    End Get
  End Property

  Function [Get]() As CacheItem
    ' This starts as an empty item with no MasterData, and it is filled from the database only if
    ' the cache supplies nothing.
    Dim result As New CacheItem With {.ProcName = "usp_GetConveyorLaneOwnerClient", .RootName = "ConveyorLaneOwnerClient", .RootDisplayName = "ConveyorLaneOwnerClient"}
    ' description stays Nothing and is passed to Finalise as webUserName.
    Dim description As String = Nothing

    APSV.LastActivityDateTime = Now
    Try

      'EXPIRY CACHE (IF NECESSARY)
      For i As Integer = 1 To Me.CacheItemList.Count
        ' The loop count is fixed before it starts, so each item is taken once and put back only
        ' if its expiry is still in the future; after the loop, only live items remain.
        Dim expiredItem As CacheItem = Nothing
        If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then Me.CacheItemList.Add(expiredItem)
      Next

      ' This picks the item with the latest expiry. Every item comes from the same parameterless
      ' procedure, so any live item answers the same query.
      For Each cacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        result = cacheItem
        'FUCK IT - TAKES TO MOST RECENT IN LIST
        Exit For
      Next

      ' A cache miss leads to a database load, and Now.Ticks becomes the new item's ID, so IDs are
      ' only as unique as the clock tick.
      If result.MasterData Is Nothing Then
        'DAL CORRELATION ID
        result.CacheItemID = Now.Ticks
        result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(ProcID:=Constants.Enums.DBProcData.usp_GetConveyorLaneOwnerClient)
        result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(ProcID:=Constants.Enums.DBProcData.usp_GetConveyorLaneOwnerClient)
        result.MaxRows = APSV.DataLayer.GetMaxRows(ProcID:=Constants.Enums.DBProcData.usp_GetConveyorLaneOwnerClient)

        'USING MICROSOFT.DATA.SQLCLIENT FOR DATABASE HITS
        Dim dbConnection As New Connection
        Dim sqlComm As SqlClient.SqlCommand
        Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable

        ' Finalise uses these start ticks to work out the elapsed time.
        Dim startTime As Long = Now.Ticks

        ' SQLParameters builds a fresh empty list on every read, so the procedure is called with
        ' no parameters.
        result.Parameters = result.SQLParameters
        Try

          APSV.ShowDALHourGlass?.Invoke()

          ' OpenConn signals failure by returning False; throwing here sends that failure to the
          ' Finalise catch path.
          If dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(dbConnection.ConnectionError)
          End If

          sqlComm = New SqlClient.SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          sqlComm.Parameters.AddRange(result.SQLParameters.ToArray)

          sqlDataAdapter.SelectCommand = sqlComm
          ' BeginLoadData and EndLoadData suspend notifications and constraint checks while Fill
          ' runs.
          dt.BeginLoadData()

          sqlDataAdapter.Fill(dt)

          dt.EndLoadData()

          ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
          ' IsMaxRows is set. With MaxRows 0, Take yields nothing, CopyToDataTable throws, and the
          ' catch below handles it.
          If dt.Rows.Count > result.MaxRows Then
            'MASTER DATA MAX ROWS...
            result.IsMaxRows = True
            dt = (From d In dt.AsEnumerable Take result.MaxRows).CopyToDataTable
          End If

          result.MasterData = dt

          ' The item is cached only after the fill succeeds, so any exception above keeps it out
          ' of the cache.
          CacheItemList.Add(result)

          result.Finalise(webUserName:=description, startTimer:=startTime)

        Catch ex As SqlException
          result.Finalise(webUserName:=description, startTimer:=startTime, exception:=ex)
        Catch ex As Exception
          result.Finalise(webUserName:=description, startTimer:=startTime, exception:=ex)
        Finally
          ' This runs on both success and failure, so the connection and adapter are released
          ' either way.
          dbConnection?.CloseConn()
          dbConnection.Dispose()
          sqlDataAdapter.Dispose()
        End Try

        ' A failed load returns at once and skips the max-rows handler; the outer Finally still
        ' hides the hourglass.
        If result.Success = False Then
          Return result
        End If

      End If

      ' This also fires on cache hits whose stored item was truncated.
      If result.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(result)
      End If

      Return result

    Finally
      ' The hourglass is hidden on every exit, including cache hits where it was never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' ConveyorLaneOwnerClientID goes to the procedure and comes back from it, and the value the
  ''' procedure writes back is stored in ReturnValue.
  ''' </summary>
  Public Function Save(ConveyorLaneID As Int32?, ConveyorLaneOwnerClientID As Int32?, OwnerClientID As Int32?) As ProcResult

    Dim result As ProcResult
    Dim paramList As New List(Of SqlClient.SqlParameter)
    Dim description As String = Nothing

    APSV.LastActivityDateTime = Now
    Try

      'NOTE: add the parameters
      paramList.Add(ParameterHelper.CreateParameter(fieldName:="ConveyorLaneID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=ConveyorLaneID))
      ' InputOutput lets the procedure write the row ID back into this parameter; a null input is
      ' passed as given.
      paramList.Add(ParameterHelper.CreateParameter(fieldName:="ConveyorLaneOwnerClientID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.InputOutput, value:=ConveyorLaneOwnerClientID))
      paramList.Add(ParameterHelper.CreateParameter(fieldName:="OwnerClientID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=OwnerClientID))

      ' ProcType SAVE tags the result for Finalise and its consumers.
      result = New ProcResult With {.ProcName = "usp_SaveConveyorLaneOwnerClient", .RootName = "ConveyorLaneOwnerClient", .Parameters = paramList, .ProcType = Constants.Enums.ProcType.SAVE}

      'USING MICROSOFT.DATA.SQLCLIENT FOR DATABASE HITS
      APSV.ShowDALHourGlass?.Invoke()
      Dim dbConnection As New Connection
      Dim sqlComm As SqlClient.SqlCommand
      Dim startTime As Long = Now.Ticks

      Try
        If dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
          Throw New Exception(dbConnection.ConnectionError)
        End If

        ' The timeout is read from configuration on each call instead of from a cache item.
        sqlComm = New SqlClient.SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(ProcID:=Constants.Enums.DBProcData.usp_SaveConveyorLaneOwnerClient), .CommandText = result.ProcName}
        sqlComm.Parameters.AddRange(paramList.ToArray)

        sqlComm.ExecuteNonQuery()

        'NOTE: check if there are any outputs
        If sqlComm.Parameters("@ConveyorLaneOwnerClientID").Value Is System.DBNull.Value Then
          ' A DBNull output counts as a failure and is recorded through Finalise in the catch
          ' below.
          Throw New Exception("No value was returned for ConveyorLaneOwnerClientID")
        Else
          result.ReturnValue = sqlComm.Parameters(String.Concat("@", "ConveyorLaneOwnerClientID")).Value
        End If

        result.Finalise(webUserName:=description, startTimer:=startTime)

      Catch ex As SqlException
        result.Finalise(webUserName:=description, startTimer:=startTime, exception:=ex)
      Catch ex As Exception
        result.Finalise(webUserName:=description, startTimer:=startTime, exception:=ex)
      Finally
        ' Caches are cleared even when the save failed, so the next Get always reloads from the
        ' database.
        CacheExpiry.ExpireSaveRelatedCache()
        dbConnection?.CloseConn()
        dbConnection.Dispose()
      End Try

      Return result
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


  ''' <summary>
  ''' Unlike Save, no output is checked, so success only means the procedure ran without error.
  ''' </summary>
  Public Function Delete(ConveyorLaneOwnerClientID As Int32?) As ProcResult

    Dim result As ProcResult
    Dim paramList As New List(Of SqlClient.SqlParameter)
    Dim description As String = Nothing

    APSV.LastActivityDateTime = Now
    Try

      'NOTE: add the parameters
      paramList.Add(ParameterHelper.CreateParameter(fieldName:="ConveyorLaneOwnerClientID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=ConveyorLaneOwnerClientID))

      result = New ProcResult With {.ProcName = "usp_DeleteConveyorLaneOwnerClient", .RootName = "ConveyorLaneOwnerClient", .Parameters = paramList, .ProcType = Constants.Enums.ProcType.DELETE}

      'USING MICROSOFT.DATA.SQLCLIENT FOR DATABASE HITS
      APSV.ShowDALHourGlass?.Invoke()
      Dim dbConnection As New Connection
      Dim startTime As Long = Now.Ticks

      Try
        If dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
          Throw New Exception(dbConnection.ConnectionError)
        End If

        Dim sqlComm As New SqlClient.SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(ProcID:=Constants.Enums.DBProcData.usp_DeleteConveyorLaneOwnerClient), .CommandText = result.ProcName}
        sqlComm.Parameters.AddRange(paramList.ToArray)

        sqlComm.ExecuteNonQuery()

        result.Finalise(webUserName:=description, startTimer:=startTime)

      Catch ex As SqlException
        result.Finalise(webUserName:=description, startTimer:=startTime, exception:=ex)
      Catch ex As Exception
        result.Finalise(webUserName:=description, startTimer:=startTime, exception:=ex)
      Finally
        ' As in Save, the caches are cleared whatever the outcome.
        CacheExpiry.ExpireDeleteRelatedCache()
        dbConnection?.CloseConn()
        dbConnection.Dispose()
      End Try

      Return result
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
