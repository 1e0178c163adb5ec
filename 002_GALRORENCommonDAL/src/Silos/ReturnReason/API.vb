' Reads, saves and deletes ReturnReason rows through stored procedures, and keeps fetched lists in
' a per-instance cache. Get purges expired entries and looks for a cached list that can serve the
' requested IsActive filter; otherwise it loads the table with usp_GetReturnReason. On success it
' returns a filtered copy made by CacheItem.ApplyLinq. Save and Delete each open their own
' Connection with the constructor's credentials, run a procedure and finalise a ProcResult. They
' then call the CacheExpiry helpers whether or not the call succeeded. Database errors go into the
' Finalise call on the returned result rather than being thrown.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.ReturnReason
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ReturnReason
Public Class API

#Region "Properties"

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ReturnReason"

#End Region

#Region "Constructor"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Methods"

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' IsActive defaults to False, which ApplyLinq treats as no filter; True keeps only the rows
  ''' whose ISACTIVE field is true.
  ''' </summary>
  Public Function [Get](Optional ByVal IsActive As Boolean = False) As CacheItem

    ' The new item records the requested filter; if the cache supplies an entry, the cached entry
    ' replaces this item.
    Dim item As New CacheItem(IsActive)
    item.ProcName = "usp_GetReturnReason"
    item.RootName = "ReturnReason"
    item.RootDisplayName = "ReturnReason"
    Dim CompositeUsername As String = Nothing

    APSV.LastActivityDateTime = Date.Now()

    Try

      'Remove expired cache
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        ' Each pass takes one entry and puts it back only if it has not expired, which leaves the
        ' surviving entries in their original order.
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      'Try getting cacheitem from cache
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(p) p.ExpiryDateTime)
        ' A truncated list lacks the rows beyond MaxRows, so it is reused only when
        ' GeneralHelpers.ExactMatch accepts its IsActive value against the requested one.
        If cachedItem.IsMaxRows Then
          If GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) Then
            item = cachedItem
            Exit For
          End If
        Else
          ' A complete list is reused when it was stored with IsActive False or with the same
          ' flag. Example: cached False, request True: the list is reused and ApplyLinq drops
          ' inactive rows. Cached True, request False: neither test holds, so the table is fetched
          ' again.
          If cachedItem.IsActive = False OrElse
            cachedItem.IsActive = IsActive Then
            item = cachedItem
            Exit For
          End If
        End If
      Next

      'Get from db if not cached or not latest version
      If item.MasterData Is Nothing Then

        'initialise item
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetReturnReason)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetReturnReason)
        item.MaxRows = APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetReturnReason)

        'connection
        Dim conn As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
        Dim cmd As SQLCommand
        Dim da As SQLDataAdapter = New SQLDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dStart As Long = Date.Now.Ticks

        ' SQLParameters is empty, so the procedure is called without parameters, and the IsActive
        ' filter is applied afterwards in ApplyLinq.
        item.Parameters = item.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          'open connection
          If Not conn.OpenConn(_appDbCredentials.Server,
                              _appDbCredentials.Database,
                              _appDbCredentials.UserName,
                              _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          'command
          cmd = New SQLCommand With {.Connection = conn.Conn,
                                  .CommandType = CommandType.StoredProcedure,
                                  .CommandTimeout = item.QueryTimeout,
                                  .CommandText = item.ProcName}
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          da.SelectCommand = cmd

          'execute
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          'manage max rows
          If dt.Rows.Count > item.MaxRows Then
            ' Example: with MaxRows 200 and 250 rows, 200 rows are kept and IsMaxRows is set,
            ' which limits later reuse to exact IsActive matches.
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
          End If

          'output
          item.MasterData = dt

          'update cache
          CacheItemList.Add(item)

          ' Reached only after a successful fill and Add, so a failed fetch is not reused from the
          ' cache.
          item.Finalise(CompositeUsername, dStart)

        Catch ex As SqlException
          ' SqlException derives from Exception, so it must be caught first; each exception type
          ' goes to its own Finalise argument.
          item.Finalise(CompositeUsername, dStart, , , ex)

        Catch ex As Exception
          item.Finalise(CompositeUsername, dStart, , ex)

        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          da.Dispose()
        End Try

        If Not item.Success Then
          ' A failed fetch returns the unfiltered item without calling ApplyLinq.
          Return item
        End If

      End If

      If item.IsMaxRows Then
        ' Also runs on cache hits, because IsMaxRows is stored on the cached item.
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If

      ' ApplyLinq builds a new CacheItem holding copied rows, so the cached table is not handed to
      ' the caller. LinqParameters always includes IsActive, so the filtering branch runs; if no
      ' row matches, the result is an empty clone that keeps the columns.
      Return item.ApplyLinq(IsActive)

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' ReturnReasonID is InputOutput: the value passed in, Nothing or an ID, goes to the procedure,
  ''' and the ID the procedure sets is read back into ReturnValue.
  ''' </summary>
  Public Function Save(ByVal IsActive As Boolean, ByVal ReturnReasonID As Integer?, ByVal ReturnReasonName As String) As ProcResult

    Dim parameters As New List(Of SqlParameter)
    Dim CompositeUsername As String = Nothing
    APSV.LastActivityDateTime = Date.Now()
    Try

      ' The parameters are built outside the inner Try, so an exception from ParameterHelper
      ' reaches the caller instead of becoming a failed ProcResult.
      parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      parameters.Add(ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.InputOutput, ReturnReasonID))
      parameters.Add(ParameterHelper.CreateParameter("ReturnReasonName", SqlDbType.VarChar, ParameterDirection.Input, ReturnReasonName))

      Dim ret As New ProcResult With {.ProcName = "usp_SaveReturnReason",
                                      .RootName = "ReturnReason",
                                      .Parameters = parameters,
                                      .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE}

      APSV.ShowDALHourGlass?.Invoke()

      'DB Save operation
      Dim conn As New GALROREN.Common.DAL.Framework.Connection
      Dim cmd As SQLCommand
      Dim dt0 As Long = Date.Now.Ticks

      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        cmd = New SQLCommand With {.Connection = conn.Conn,
                                   .CommandType = CommandType.StoredProcedure,
                                   .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveReturnReason),
                                   .CommandText = ret.ProcName}

        cmd.Parameters.AddRange(parameters.ToArray)

        cmd.ExecuteNonQuery()

        ' A DBNull output becomes an exception, so the general catch finalises ret as failed
        ' instead of returning an empty ReturnValue. A missing parameter of that name also throws
        ' here and is caught the same way.
        If cmd.Parameters.Item("@ReturnReasonID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for ReturnReasonID")
        Else
          ret.ReturnValue = cmd.Parameters.Item("@ReturnReasonID").Value
        End If

        If Not APSV.IsWeb Then
          ' Outside the web context, a successful save also records a web cache expiry through
          ' DBWebCacheExpiry.Save with this fixed argument.
          APSV.DataLayer.DBWebCacheExpiry.Save(21867)
        End If

        ret.Finalise(CompositeUsername, dt0)

      Catch ex As SqlException
        ret.Finalise(CompositeUsername, dt0, , , ex)

      Catch ex As Exception
        ret.Finalise(CompositeUsername, dt0, , ex)

      Finally
        ' Placed in Finally, so related caches are expired whether the save succeeded or failed,
        ' before the connection is closed.
        CacheExpiry.ExpireSaveRelatedCache()
        If conn IsNot Nothing Then
          conn.CloseConn()
        End If
        conn.Dispose()
      End Try

      ' Success or failure is read from ret's finalised state, not from an exception.
      Return ret

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' The row count from ExecuteNonQuery is not read, so a finalised success means only that the
  ''' procedure ran without error.
  ''' </summary>
  Public Function Delete(ByVal ReturnReasonID As Integer?) As ProcResult

    Dim parameters As New List(Of SqlParameter)
    Dim CompositeUsername As String = Nothing
    APSV.LastActivityDateTime = Date.Now()
    Try

      parameters.Add(ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID))

      Dim ret As New ProcResult With {.ProcName = "usp_DeleteReturnReason",
                                      .RootName = "ReturnReason",
                                      .Parameters = parameters,
                                      .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.DELETE}

      APSV.ShowDALHourGlass?.Invoke()

      'DB Delete operation
      Dim conn As New GALROREN.Common.DAL.Framework.Connection
      Dim cmd As SQLCommand
      Dim dt0 As Long = Date.Now.Ticks

      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        cmd = New SQLCommand With {.Connection = conn.Conn,
                                   .CommandType = CommandType.StoredProcedure,
                                   .CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_DeleteReturnReason),
                                   .CommandText = ret.ProcName}

        cmd.Parameters.AddRange(parameters.ToArray)

        cmd.ExecuteNonQuery()

        If Not APSV.IsWeb Then
          ' As in Save, a successful delete outside the web context records a web cache expiry,
          ' here with its own fixed argument.
          APSV.DataLayer.DBWebCacheExpiry.Save(21865)
        End If

        ret.Finalise(CompositeUsername, dt0)

      Catch ex As SqlException
        ret.Finalise(CompositeUsername, dt0, , , ex)

      Catch ex As Exception
        ret.Finalise(CompositeUsername, dt0, , ex)

      Finally
        ' Runs on success and on failure, so related caches are expired even when the delete
        ' throws.
        CacheExpiry.ExpireDeleteRelatedCache()
        If conn IsNot Nothing Then
          conn.CloseConn()
        End If
        conn.Dispose()
      End Try

      Return ret

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function
#End Region

End Class
End Namespace
