' Reads and writes the error log through two stored procedures and keeps fetched result sets in an
' in-memory cache. Get first drops expired cache entries. It then looks for a cached result that
' either matches every filter exactly or holds a superset of the requested rows, and only on a
' miss opens a connection, runs usp_System_GetErrorLog and stores the trimmed table. Either way,
' the rows are narrowed in memory by ApplyLinq before being returned. Save can check the calling
' web user's role before running usp_System_SaveErrorLog, and every save attempt ends by calling
' CacheExpiry, which empties the ErrorLog cache and four related caches so later reads go back to
' the database.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ErrorLog

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Store of cached query results: Get rotates, searches and appends to it, and CacheExpiry
    ''' empties it after any save.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ErrorLog"

    ''' <summary>
    ''' True only when exactly one cached entry carries this ID, so zero matches and duplicate
    ''' matches both give False. IDs are taken from DateTime.Now.Ticks when a fetch happens.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#Region "ctor"
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get routine"
    ''' <summary>
    ''' A filter left as Nothing, or IsError left False, means no filter. DateFrom, DateTo and
    ''' DBSearchText only take part in cache matching, while the other eight are also reapplied in
    ''' memory by ApplyLinq on the returned item.
    ''' </summary>
    Public Function [Get](Optional DateFrom As DateTime? = Nothing _
                        , Optional DateTo As DateTime? = Nothing _
                        , Optional DBSearchText As String = Nothing _
                        , Optional ErrorLogID As Integer? = Nothing _
                        , Optional ErrorNo As Integer? = Nothing _
                        , Optional ErrorTypeID As Integer? = Nothing _
                        , Optional IsError As Boolean = False _
                        , Optional MajorVersion As Integer? = Nothing _
                        , Optional MinorVersion As Integer? = Nothing _
                        , Optional UserName As String = Nothing _
                        , Optional WebUserName As String = Nothing _
                        ) As CacheItem

      ' newItem starts as the request and is replaced by the cached entry on a hit; MasterData
      ' still being Nothing afterwards is what signals a miss.
      Dim newItem As New CacheItem(DateFrom,
                                   DateTo, DBSearchText, ErrorLogID, ErrorNo, ErrorTypeID, IsError, MajorVersion, MinorVersion, UserName, WebUserName)

      newItem.ProcName = "usp_System_GetErrorLog"
      newItem.RootName = "ErrorLog"
      newItem.RootDisplayName = "ErrorLog"

      Dim selectedUserId As String = Nothing


      Try

        'first, expire any
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Each pass takes one entry and puts it back only if it has not expired. The loop bound
          ' is the count read once at the start, so each entry present then is visited once, and
          ' expired ones are simply not re-added.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        'exit on 1st found cached item
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated (IsMaxRows) entry lacks the rows past MaxRows, so it can only serve an
          ' identical request: all eleven arguments must match exactly.
          If item.IsMaxRows Then
            'can get more rows from here if needed
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) OrElse Not GeneralHelpers.ExactMatch(item.DateTo, dateTo) OrElse Not GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) OrElse Not GeneralHelpers.ExactMatch(item.ErrorLogID, errorLogID) OrElse Not GeneralHelpers.ExactMatch(item.ErrorNo, errorNo) OrElse Not GeneralHelpers.ExactMatch(item.ErrorTypeID, errorTypeID) OrElse Not GeneralHelpers.ExactMatch(item.IsError, isError) OrElse Not GeneralHelpers.ExactMatch(item.MajorVersion, MajorVersion) OrElse Not GeneralHelpers.ExactMatch(item.MinorVersion, MinorVersion) OrElse Not GeneralHelpers.ExactMatch(item.UserName, userName) OrElse Not GeneralHelpers.ExactMatch(item.WebUserName, WebUserName) Then
              'Do nothing
            Else
              newItem = item
              Exit For
            End If
          Else
            'can return all rows from here
            If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, dateTo) AndAlso item.DBSearchText = DBSearchText Then
              ' A complete entry can serve a narrower request. Each filter it was fetched without
              ' (Nothing) gives a superset of rows, which ApplyLinq later narrows. Example: an
              ' entry fetched with ErrorNo Nothing, with the same dates and search text, serves a
              ' request for ErrorNo 5, and the result is cut down to ErrorNo 5.
              If item.ErrorLogID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ErrorLogID, errorLogID) Then
                If item.ErrorNo Is Nothing OrElse GeneralHelpers.ExactMatch(item.ErrorNo, errorNo) Then
                  If item.ErrorTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ErrorTypeID, errorTypeID) Then
                    ' An entry fetched with IsError False was unfiltered on that flag and serves
                    ' either value; one fetched with True only serves a request for True.
                    If Not item.IsError OrElse item.IsError = isError Then
                      If item.MajorVersion Is Nothing OrElse GeneralHelpers.ExactMatch(item.MajorVersion, majorVersion) Then
                        If item.MinorVersion Is Nothing OrElse GeneralHelpers.ExactMatch(item.MinorVersion, minorVersion) Then
                          If item.UserName Is Nothing OrElse GeneralHelpers.ExactMatch(item.UserName, userName) Then
                            If item.WebUserName Is Nothing OrElse GeneralHelpers.ExactMatch(item.WebUserName, WebUserName) Then
                              newItem = item
                              Exit For
                            End If
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        Next

        ' Cache miss: the timeout, expiry and row limit come from the DataLayer settings for this
        ' procedure.
        If newItem.MasterData Is Nothing Then

          ' The fetch time in ticks becomes the entry's ID, which is the key CacheExists looks up.
          newItem.CacheItemID = DateTime.Now.Ticks
          newItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorLog)
          newItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorLog)
          newItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorLog)

          'set generic proc info
          Dim dbConn As New GALROREN.Common.DAL.Framework.Connection
          Dim dbCmd As SqlCommand
          Dim sqlDataAdapter As New SqlDataAdapter
          Dim dt As New DataTable

          Dim dbCall_ID As Long

          ' Passed to every Finalise call so the outcome is reported against this call.
          dbCall_ID = Date.Now.Ticks

          'add the proc parameters
          newItem.Parameters = newItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke
            If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dbConn.ConnectionError)
            End If

            'Set the command to use the connection and stored procedure
            dbCmd = New SqlCommand() With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName
                                                    }
            dbCmd.Parameters.AddRange(newItem.SQLParameters.ToArray)

            'get the data from SQL
            sqlDataAdapter.SelectCommand = dbCmd
            ' BeginLoadData suspends constraint checks and index upkeep while Fill loads, and
            ' EndLoadData restores them.
            dt.BeginLoadData()
            sqlDataAdapter.Fill(dt)
            dt.EndLoadData()

            'flag as more rows available
            If dt.Rows.Count > newItem.MaxRows Then
              ' All rows are fetched first, then only the first MaxRows are kept and the entry is
              ' flagged. Example: with MaxRows 1000 and 1200 rows returned, 1000 rows are kept and
              ' IsMaxRows is set.
              newItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable
            End If

            newItem.MasterData = dt

            ' Only reached after a successful fill, so a failed query never enters the cache.
            CacheItemList.Add(newItem)
            'pass the Success Flag to the Queue
            newItem.Finalise(selectedUserId, dbCall_ID)

          Catch sqlex As SqlException
            'pass the Success Flag (false) to the Queue with the exception
            newItem.Finalise(selectedUserId, dbCall_ID, Nothing, Nothing, sqlex)
          Catch ex As Exception
            'pass the Success Flag (false) to the Queue With the exception
            newItem.Finalise(selectedUserId, dbCall_ID, Nothing, ex)
          Finally
            'final cleanup
            If dbConn IsNot Nothing Then
              ' Runs on success and on failure, so the connection and adapter are released either
              ' way.
              dbConn.CloseConn()
            End If
            dbConn.Dispose()
            sqlDataAdapter.Dispose()
          End Try

          ' A failed fetch returns the unfiltered item carrying the error details, skipping
          ' ApplyLinq and the max-rows event.
          If Not newItem.Success Then
            Return newItem
          End If

        End If

        ' Fires for both freshly fetched and cached truncated entries, so listeners hear of
        ' truncation on every such read.
        If newItem.IsMaxRows Then
          'raise max rows flag event
          APSV.HandleDALIsMaxRows?.Invoke(newItem)
        End If

        ' Returns what ApplyLinq builds from the cached or fresh entry, while the entry itself
        ' stays in the cache for later requests.
        Return newItem.ApplyLinq(ErrorLogID, ErrorNo, ErrorTypeID, IsError, MajorVersion, MinorVersion, UserName, WebUserName)

      Finally
        ' Hides the hourglass on every exit, including cache hits where it was never shown.
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

#End Region

#Region "save routine"
    ''' <summary>
    ''' WebUID is not sent to the procedure; it only triggers the role check below, which is skipped
    ''' when WebUID is Nothing.
    ''' </summary>
    Public Function Save(ErrorLogID As Integer?, ErrorNo As Integer?, ErrorText As String, ErrorTypeID As Integer?, EventName As String, ExecutionTime As Integer?, ParameterText As String, WebUserName As String, Optional WebUID As Integer? = Nothing) As Framework.ProcResult

      Dim selectedUserId As String = Nothing
      Dim parameters As New List(Of SqlParameter)

      Try

        ' ErrorLogID is InputOutput so the procedure can hand back the ID of the saved row, which
        ' is read after execution.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.InputOutput, ErrorLogID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ErrorNo", SqlDbType.Int, ParameterDirection.Input, ErrorNo))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ErrorText", SqlDbType.VarChar, ParameterDirection.Input, ErrorText))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, EventName))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ExecutionTime", SqlDbType.Int, ParameterDirection.Input, ExecutionTime))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, ParameterText))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, WebUserName))

        Dim result As New Framework.ProcResult() With {.ProcName = "usp_System_SaveErrorLog", .RootName = "ErrorLog", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

        ' Each failed lookup below finalises the result as unsuccessful and returns before any
        ' connection is opened.
        If WebUID IsNot Nothing Then
          Dim cacheResult As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not cacheResult.Success Then
            result.Finalise(selectedUserId,,cacheResult.ExtendedErrorMessage,,, False)
            Return result
          End If
          ' An empty user lookup fails the save before the first row is read.
          If GeneralHelpers.IsEmpty(cacheResult.Data) Then
            result.Finalise(selectedUserId,,"The current user could not be found",,, False)
            Return result
          End If
          ' The composite user name is passed to every later Finalise call, including failures.
          selectedUserId = cacheResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' The user's role ID is checked for full access, and an empty result is treated as
          ' having no permission.
          cacheResult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, cacheResult.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not cacheResult.Success Then
            result.Finalise(selectedUserId,,cacheResult.ExtendedErrorMessage,,, False)
            Return result
          End If
          If GeneralHelpers.IsEmpty(cacheResult.Data) Then
            result.Finalise(selectedUserId,,"The current user does not have role security permission to edit this data",,, False)
            Return result
          End If
        End If

        APSV.ShowDALHourGlass?.Invoke()

        Dim dbConn As New Framework.Connection

        Dim dbCmd As SqlCommand

        Dim dbCall_ID As Long = Date.Now.Ticks

        Try
          'open the database connection
          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConn.ConnectionError)
          End If

          'Set the command to use the connection and stored procedure
          dbCmd = New SqlCommand() With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveErrorLog), .CommandText = result.ProcName}
          dbCmd.Parameters.AddRange(parameters.ToArray)

          'input/outputs
          dbCmd.ExecuteNonQuery()

          'return values
          If dbCmd.Parameters("@ErrorLogID").Value Is DBNull.Value Then
            ' Thrown inside the Try, so a missing ID ends as a failed result through the general
            ' catch rather than escaping to the caller.
            Throw New Exception("No value was returned for ErrorLogID")
          Else
            result.ReturnValue = dbCmd.Parameters("@ErrorLogID").Value
          End If

          result.Finalise(selectedUserId, dbCall_ID)

        Catch sqlex As SqlException
          result.Finalise(selectedUserId, dbCall_ID, Nothing, Nothing, sqlex)

        Catch ex As Exception
          result.Finalise(selectedUserId, dbCall_ID, Nothing, ex)

        Finally
          ' Clears the caches whether or not the save succeeded, so the next Get for any of them
          ' queries the database.
          CacheExpiry.ExpireSaveRelatedCache()

          If Not dbConn Is Nothing Then
            dbConn.CloseConn()
          End If
          dbConn.Dispose()
        End Try

        ' Database errors and a missing ID are reported through the result's Finalise state rather
        ' than thrown.
        Return result

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

  End Class

  ''' <summary>
  ''' Groups the caches that an error-log save makes stale.
  ''' </summary>
  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
      ' Clears the ErrorLog cache held by APSV.DataLayer along with the related error-log and
      ' unauthorised-session caches; Save calls this from its Finally block.
      APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear
      APSV.DataLayer.ErrorLog.CacheItemList.Clear
      APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
      APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear
    End Sub

  End Class


End Namespace
