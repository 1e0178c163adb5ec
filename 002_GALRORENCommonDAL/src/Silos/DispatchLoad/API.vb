' Reads and saves dispatch loads through stored procedures, keeping read results in an in-memory
' cache owned by each API instance. Get drops expired cache entries and returns a cached item
' whose DispatchLoadID matches. Otherwise it runs usp_GetDispatchLoad, trims the rows to the
' configured maximum and caches the new item. Save runs usp_SaveDispatchLoad with an in/out ID
' parameter, then expires save-related cache whether or not the call worked. Both methods open and
' close their own connection from the credentials given at construction, and both end by calling
' HideDALHourGlass.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchLoad
Public Class API

  ''' <summary>
  ''' Read on every Get and Save call; each call opens and closes its own connection with these
  ''' details, so no connection outlives a call.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " CacheStuff "

  ''' <summary>
  ''' Holds this instance's cached reads; Get removes expired items and adds each successful fresh
  ''' read, and TryTake and Add on it can be called concurrently.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DispatchLoad"

  ''' <summary>
  ''' True only when exactly one cached item has this ID; no match and duplicate IDs both give
  ''' False.
  ''' </summary>
  Default ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Dim check = From c In CacheItemList Where c.CacheItemID = id
      Return (check.Count = 1)
    End Get
  End Property

#End Region

  Public Sub New(
     appDbCredentials As AppDBCredentials
  )
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional DispatchLoadID As Integer? = Nothing) As CacheItem

    ' Starts empty with the requested ID; it is swapped for a matching cached item if one exists,
    ' and MasterData stays Nothing until a query fills it, which is the test below.
    Dim returnValue = New CacheItem(DispatchLoadID) With {.ProcName = "usp_GetDispatchLoad", .RootName = "DispatchLoad", .RootDisplayName = "DispatchLoad"}
    Dim errorIID As String = Nothing
    LastActivityDateTime = Date.Now

    Try

      ' Purges expired items: the count is read once, so each item present at the start is taken
      ' once and re-added only if its ExpiryDateTime is still in the future, e.g. three items with
      ' one expired leaves two.
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      'use the most recent cache item
      For Each item In (From e In CacheItemList Order By e.ExpiryDateTime Descending)
        ' Both branches take the first item, newest expiry first, whose DispatchLoadID matches by
        ' ExactMatch, whether or not it was truncated.
        If item.IsMaxRows Then
          If ExactMatch(item.DispatchLoadID, DispatchLoadID) Then
            returnValue = item
            Exit For
          End If
        Else
          If ExactMatch(item.DispatchLoadID, DispatchLoadID) Then
            returnValue = item
            Exit For
          End If
        End If
      Next

      If returnValue.MasterData Is Nothing Then

        ' The tick count becomes the ID that CacheExists looks up.
        returnValue.CacheItemID = Date.Now.Ticks
        returnValue.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchLoad)
        returnValue.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchLoad)
        returnValue.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchLoad)

        Dim conn As Connection = New Connection
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand
        Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim queryTime As Long = Date.Now.Ticks
        returnValue.Parameters = returnValue.SQLParameters
        Try
          ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = returnValue.QueryTimeout, .CommandText = returnValue.ProcName}
          cmd.Parameters.AddRange(returnValue.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          Dim numRows = dt.Rows.Count
          ' Keeps only the first MaxRows rows and flags the item, e.g. MaxRows 500 with 620 rows
          ' keeps 500; if MaxRows is zero or less, CopyToDataTable gets no rows and throws, and
          ' the general handler records it.
          If numRows > returnValue.MaxRows Then
            returnValue.IsMaxRows = True
            dt = (From row In dt Take returnValue.MaxRows).CopyToDataTable
          End If
          returnValue.MasterData = dt
          ' Only a fill that got this far is cached, so a failed read makes the next Get query
          ' again.
          CacheItemList.Add(returnValue)
          returnValue.Finalise(errorIID, queryTime)
        Catch ex As Microsoft.Data.SqlClient.SqlException
          returnValue.Finalise(errorIID, queryTime, Nothing, Nothing, ex)
        Catch ex As Exception
          returnValue.Finalise(errorIID, queryTime, Nothing, ex, Nothing)
        Finally
          ' Connection and adapter are released on every path, success or failure.
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          da.Dispose()
        End Try
        ' A failed read returns before the max-rows handler; the outer Finally still hides the
        ' hourglass.
        If Not returnValue.Success Then Return returnValue
      End If

      ' Runs for a truncated item whether it was just loaded or came from the cache, so the
      ' handler can see the same item more than once.
      If returnValue.IsMaxRows Then
        HandleDALIsMaxRows?.Invoke(returnValue)
      End If

      Return returnValue

    Finally
      ' Runs on every exit, including cache hits where ShowDALHourGlass was never called.
      HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Usp_SaveDispatchLoad
  ''' </summary>
  Public Function Save(
     ByVal DispatchDate As Date?,
      ByVal DispatchLoadID As Integer?,
      ByVal DriverName As String,
      ByVal HaulierID As Integer?,
      ByVal LoadTypeID As Integer?,
      ByVal Notes As String,
      ByVal VehicleReg As String,
      ByVal HaulierBookingRef As String,
      ByVal IsChargeable As Boolean
  ) As GALROREN.Common.DAL.Framework.ProcResult
    Dim returnValue As GALROREN.Common.DAL.Framework.ProcResult
    Dim saveParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
    Dim errorIID As String = Nothing
    LastActivityDateTime = Date.Now

    Try

      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchDate", System.Data.SqlDbType.Date, System.Data.ParameterDirection.Input, DispatchDate))
      ' InputOutput lets the procedure send back the load's ID, which becomes ReturnValue after
      ' execution.
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchLoadID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, DispatchLoadID))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DriverName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, DriverName))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HaulierID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, HaulierID))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LoadTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, LoadTypeID))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("Notes", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, Notes))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("VehicleReg", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, VehicleReg))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HaulierBookingRef", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, HaulierBookingRef))
      saveParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsChargeable", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsChargeable))

      ' If creating a parameter throws, returnValue is never assigned and the exception leaves the
      ' method after the outer Finally.
      returnValue = New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveDispatchLoad", .RootName = "DispatchLoad", .Parameters = saveParameters, .ProcType = Constants.Enums.ProcType.SAVE}

      ShowDALHourGlass?.Invoke()
      Dim conn As New GALROREN.Common.DAL.Framework.Connection
      Dim cmd As Microsoft.Data.SqlClient.SqlCommand
      Dim queryTime As Long = Date.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
        cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDispatchLoad), .CommandText = returnValue.ProcName}
        cmd.Parameters.AddRange(saveParameters.ToArray)
        cmd.ExecuteNonQuery()
        ' The lookup needs the parameter to be named @DispatchLoadID; a DBNull result is turned
        ' into an exception so it is recorded as a failure.
        If cmd.Parameters("@DispatchLoadID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DispatchLoadID")
        returnValue.ReturnValue = cmd.Parameters("@DispatchLoadID").Value
        returnValue.Finalise(errorIID, queryTime)
      Catch ex As Microsoft.Data.SqlClient.SqlException
        returnValue.Finalise(errorIID, queryTime, Nothing, Nothing, ex)
      Catch ex As Exception
        returnValue.Finalise(errorIID, queryTime, Nothing, ex, Nothing)
      Finally
        ' Save-related cache is expired even when the save failed.
        CacheExpiry.ExpireSaveRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      ' Procedure errors are reported through the returned ProcResult, not thrown.
      Return returnValue
    Finally
      HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
